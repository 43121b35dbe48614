' Draws the fixed parts of a DANFE page on a print page: ruled boxes, section captions, the
' receipt stub, the logo and grey background stamps. Apart from the company name read from
' SysEmpresa and the contingency reason and time, it prints no invoice data. Every position is a
' number in layout units multiplied by gCen2Pix and added to a page origin built from gMargTop and
' gMargEsq. The module-level mnPrtIni* fields hold already-scaled column starts for the product
' grid and must be filled before the procedure runs. The arguments vFlaImpCCe, vFlaPagAdi and
' vFlaImp choose the layout, and module state such as mnTipAmb, mnContig, mnContig2, gParImpRasc,
' mnFlaPrtFreCanh and mnFlaPrtDadAdic adds stamps, swaps captions or changes box shapes.
Option Strict Off
Option Explicit On
Module modDanfe
	
	Public mnPrtLarCod As Single
	Public mnPrtLarVDe As Single
	Public mnPrtLarCFi As Single
	Public mnPrtLarCst As Single
	Public mnPrtLarCfo As Single
	
	Public mnPrtLarUND As Single
	Public mnPrtLarQtd As Single
	
	Public mnPrtLarVUn As Single
	Public mnPrtLarVTo As Single
	
	Public mnPrtLarBIc As Single
	Public mnPrtLarIcm As Single
	Public mnPrtLarVIP As Single
	
	Public mnPrtLarAIc As Single
	Public mnPrtLarAIp As Single
	
	''' <summary>
	''' Left edges of the product grid columns. They are added straight to lXPagIni with no gCen2Pix
	''' factor, so they must already be in device units. The mask draws a vertical divider at most
	''' of them and puts each column caption 0.03 layout units to the right of its edge. Moving one
	''' edge therefore moves both its divider and its caption.
	''' </summary>
	Public mnPrtIniCod As Single
	Public mnPrtIniVDe As Single
	Public mnPrtIniCFi As Single
	Public mnPrtIniCst As Single
	Public mnPrtIniCfo As Single
	
	Public mnPrtIniUND As Single
	Public mnPrtIniQtd As Single
	
	Public mnPrtIniVUn As Single
	Public mnPrtIniVTo As Single
	
	Public mnPrtIniBIc As Single
	Public mnPrtIniIcm As Single
	Public mnPrtIniVIP As Single
	
	Public mnPrtIniAIc As Single
	Public mnPrtIniAIp As Single
	
	Public mnTopQuadProd As Single = 18.4
	Public mnTopQuadProd2 As Single = 9.13
	
	Public mnBotQuadProd As Single = 25.91
	
	
	''' <summary>
	''' vFlaPagAdi set means a continuation page: no stub and no recipient, invoice, tax or
	''' transport boxes, and the product grid starts higher. vFlaImp = 1 switches the second tax row
	''' to seven cells. vFlaImpCCe replaces everything below the header with a correction-letter
	''' form and also forces the stub. The grey stamps are drawn first so that the black lines and
	''' captions drawn afterwards sit on top of them.
	''' </summary>
	Public Sub gSubImprimeMascaraDanfe(ByVal e As System.Drawing.Printing.PrintPageEventArgs, ByVal vFlaPagAdi As Boolean, ByVal vFlaImp As Integer, Optional ByVal vFlaImpCCe As Boolean = False)
		'******************************************************************************
		'** Está função imprime a mascara
		'******************************************************************************
		
		Dim vPrtFon As Font
		Dim lPenImp As Pen
		' These coordinates are Integer. With Option Strict Off, each Single expression stored in
		' them is rounded to the nearest whole unit, so every ruled line snaps to whole device
		' units.
		Dim lYPrinted As Integer
		Dim lXIniPrint As Integer
		Dim lXFinPrint As Integer
		Dim lYFinPrint As Integer
		' lXPagIni is Single and keeps its fraction, but lPagIni is Integer and is rounded once.
		' Every vertical position therefore starts from a whole-unit top origin.
		Dim lXPagIni As Single
		Dim lPagIni As Integer
		Dim vLinMarca As Single
		
		Dim vPrtPnt As System.Drawing.PointF
		
		Dim vRazSoc As String
		
		Dim vSql As String
		
		Dim vAltPagImpresso As Single
		Dim vRegLog As SqlClient.SqlDataReader
		
		Dim vTexto As String
		Dim yBottomQuadProd As Single
		
		' If the company query fails or returns no row, vRazSoc stays empty and the stub text
		' reads "RECEBEMOS DE  OS PRODUTOS..." with a doubled space.
		vRazSoc = ""
		vRegLog = Nothing
		
		' Str puts a leading space before a non-negative number, which the SQL text tolerates.
		' Only the row whose SeqReg equals gnSeqEmp is wanted.
		vSql = "SELECT * " & "FROM SysEmpresa " & "WHERE SeqReg = " & Str(gnSeqEmp) & " "
		' The reader is closed only inside the success branch, and only the first row is read. The
		' RazSoc value is passed through gFunMostra with "" as its fallback.
		If gSubOpenDynaset(gDBSys, vSql, vRegLog) Then
			If vRegLog.Read Then
				vRazSoc = gFunMostra(vRegLog, "RazSoc", "")
			End If 
			vRegLog.Close()
		End If 
		
		' The -0.25 shifts the origin up a quarter layout unit from the top margin. Every later
		' 0.25 X offset cancels the matching horizontal shift. Example: with gMargTop = 1, lPagIni
		' = 0.75 * gCen2Pix, rounded to an Integer.
		lPagIni = (-0.25) * gCen2Pix + gMargTop * gCen2Pix
		lXPagIni = (-0.25) * gCen2Pix + gMargEsq * gCen2Pix
		' The printable height is divided here by gCen2Pix and multiplied by it again when used.
		' As a result, the bottom edge of the additional-data box lands PrintableArea.Height units
		' below lPagIni.
		vAltPagImpresso = e.PageSettings.PrintableArea.Height / gCen2Pix
		
		' A single 1-unit black pen is shared by every solid line on the page. Only the cut line
		' uses its own dashed pen.
		lPenImp = New Pen(Color.FromArgb(255, 0, 0, 0), 1)
		
		' The stamp block is entered only when mnTipAmb is "2" or mnContig is set. A page with
		' only mnContig2 set gets no contingency stamp, because mnContig2 is tested only inside
		' this block.
		If mnTipAmb = "2" Or mnContig Then
			' The stamp begins at 18 on a first page and 9 on a continuation page. Each start is
			' just below that page's product grid top (17.85 and 8.58), so the grey text lies over
			' the product rows.
			If Not vFlaPagAdi Then
				vLinMarca = 18
			Else
				vLinMarca = 9
			End If 
			
			vPrtFon = New System.Drawing.Font("Arial",45,FontStyle.Bold)
			
			' The draft stamp takes priority over the contingency stamp because of the ElseIf.
			' Each stamp line is 35pt, centred across 20.2 layout units, and advances vLinMarca by
			' 1.5.
			If gParImpRasc Then
				vPrtFon = New System.Drawing.Font("Arial",35,FontStyle.Bold)
				vPrtPnt.Y = lPagIni + vLinMarca * gCen2Pix
				vPrtPnt.X = lXPagIni + 0.25 * gCen2Pix
				gfunPrintTexto("RASCUNHO", vPrtPnt, 20.2 * gCen2Pix, vPrtFon, Brushes.LightGray, "C", e, False)
				vLinMarca = vLinMarca + 1.5
				vPrtFon = New System.Drawing.Font("Arial",35,FontStyle.Bold)
				vPrtPnt.Y = lPagIni + vLinMarca * gCen2Pix
				vPrtPnt.X = lXPagIni + 0.25 * gCen2Pix
				gfunPrintTexto("Formulário sem valor Fiscal", vPrtPnt, 20.2 * gCen2Pix, vPrtFon, Brushes.LightGray, "C", e, False)
				vLinMarca = vLinMarca + 1.5
			ElseIf mnContig Or mnContig2 Then 
				vPrtFon = New System.Drawing.Font("Arial",35,FontStyle.Bold)
				vPrtPnt.Y = lPagIni + vLinMarca * gCen2Pix
				vPrtPnt.X = lXPagIni + 0.25 * gCen2Pix
				gfunPrintTexto("DANFE em Contigência", vPrtPnt, 20.2 * gCen2Pix, vPrtFon, Brushes.LightGray, "C", e, False)
				vLinMarca = vLinMarca + 1.5
				vPrtFon = New System.Drawing.Font("Arial",35,FontStyle.Bold)
				vPrtPnt.Y = lPagIni + vLinMarca * gCen2Pix
				vPrtPnt.X = lXPagIni + 0.25 * gCen2Pix
				gfunPrintTexto("Impresso em decorrência", vPrtPnt, 20.2 * gCen2Pix, vPrtFon, Brushes.LightGray, "C", e, False)
				vLinMarca = vLinMarca + 1.5
				vPrtFon = New System.Drawing.Font("Arial",35,FontStyle.Bold)
				vPrtPnt.Y = lPagIni + vLinMarca * gCen2Pix
				vPrtPnt.X = lXPagIni + 0.25 * gCen2Pix
				gfunPrintTexto("de problemas têcnicos", vPrtPnt, 20.2 * gCen2Pix, vPrtFon, Brushes.LightGray, "C", e, False)
				vLinMarca = vLinMarca + 1.5
				' With mnContig2, a fourth, smaller 20pt line adds the contingency reason and
				' moment. It advances by 1.6, so the example above ends at 24.1.
				If mnContig2 Then
					vPrtFon = New System.Drawing.Font("Arial",20,FontStyle.Bold)
					vPrtPnt.Y = lPagIni + vLinMarca * gCen2Pix
					vPrtPnt.X = lXPagIni + 0.25 * gCen2Pix
					' msContdhCont is cut by position. It must have the year in characters 1 to 4,
					' the month in 6 to 7, the day in 9 to 10 and an eight-character time starting
					' at 12, and it is reprinted as day/month/year time. A shorter string yields
					' shorter or empty pieces from Mid rather than an error.
					gfunPrintTexto(msContxJust & " " & Mid(msContdhCont, 9, 2) & "/" & Mid(msContdhCont, 6, 2) & "/" & Mid(msContdhCont, 1, 4) & " " & Mid(msContdhCont, 12, 8), vPrtPnt, 20.2 * gCen2Pix, vPrtFon, Brushes.LightGray, "C", e, False)
					vLinMarca = vLinMarca + 1.6
				End If 
			End If 
			
			' The SEM VALOR FISCAL stamp follows any earlier stamp lines. With contingency it is
			' 35pt at the current vLinMarca. Otherwise it drops 3 more units and uses 45pt: on a
			' first page with no other stamp that is 18 + 3 = 21, and after the draft lines it is
			' 21 + 3 = 24.
			If mnTipAmb = "2" Then
				If mnContig Or mnContig2 Then
					vPrtFon = New System.Drawing.Font("Arial",35,FontStyle.Bold)
				Else
					vLinMarca = vLinMarca + 3
					vPrtFon = New System.Drawing.Font("Arial",45,FontStyle.Bold)
				End If 
				vPrtPnt.Y = lPagIni + vLinMarca * gCen2Pix
				vPrtPnt.X = lXPagIni + 0.25 * gCen2Pix
				gfunPrintTexto("SEM VALOR FISCAL", vPrtPnt, 20.2 * gCen2Pix, vPrtFon, Brushes.LightGray, "C", e, False)
			End If 
		End If 
		
		' The stub appears on a first page, and also on any correction-letter page even when
		' vFlaPagAdi is set, because the two conditions are joined with Or.
		If Not vFlaPagAdi Or vFlaImpCCe Then
			' mnFlaPrtFreCanh selects two identical stubs side by side, 0.25–10.05 and 10.3–20.1.
			' Otherwise one full-width stub with an NF-e box on the right is drawn.
			If mnFlaPrtFreCanh Then
				' Each stub is cut by horizontal rules at 0.42, 1.02 and 2.12. This gives a
				' 0.6-tall caption row for the "RECEBEMOS" text and a 1.1-tall row for the fields.
				lYPrinted = lPagIni + 0.42 * gCen2Pix
				lXIniPrint = lXPagIni + 0.25 * gCen2Pix
				lXFinPrint = lXPagIni + 10.05 * gCen2Pix
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
				
				lYPrinted = lPagIni + 0.42 * gCen2Pix
				lXIniPrint = lXPagIni + 10.3 * gCen2Pix
				lXFinPrint = lXPagIni + 20.1 * gCen2Pix
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
				
				lYPrinted = lPagIni + (1.02 * gCen2Pix)
				lXIniPrint = lXPagIni + 0.25 * gCen2Pix
				lXFinPrint = lXPagIni + 10.05 * gCen2Pix
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
				
				lYPrinted = lPagIni + (1.02 * gCen2Pix)
				lXIniPrint = lXPagIni + 10.3 * gCen2Pix
				lXFinPrint = lXPagIni + 20.1 * gCen2Pix
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
				
				lYPrinted = lPagIni + (2.12 * gCen2Pix)
				lXIniPrint = lXPagIni + 0.25 * gCen2Pix
				lXFinPrint = lXPagIni + 10.05 * gCen2Pix
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
				
				lYPrinted = lPagIni + (2.12 * gCen2Pix)
				lXIniPrint = lXPagIni + 10.3 * gCen2Pix
				lXFinPrint = lXPagIni + 20.1 * gCen2Pix
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
				
				' The four outer verticals close both stub frames over the whole 0.42–2.12 height.
				' The 0.25-unit gap between 10.05 and 10.3 is left open between them.
				lXIniPrint = lXPagIni + 0.25 * gCen2Pix
				lYPrinted = lPagIni + (0.42 * gCen2Pix)
				lYFinPrint = lPagIni + (2.12 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				lXIniPrint = lXPagIni + 10.05 * gCen2Pix
				lYPrinted = lPagIni + (0.42 * gCen2Pix)
				lYFinPrint = lPagIni + (2.12 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				lXIniPrint = lXPagIni + 10.3 * gCen2Pix
				lYPrinted = lPagIni + (0.42 * gCen2Pix)
				lYFinPrint = lPagIni + (2.12 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				lXIniPrint = lXPagIni + 20.1 * gCen2Pix
				lYPrinted = lPagIni + (0.42 * gCen2Pix)
				lYFinPrint = lPagIni + (2.12 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				' These dividers run only through the lower row. The left stub becomes 0.25–2.75
				' for the date, 2.75–8.05 for the signature and 8.05–10.05 for NF-e. The right
				' stub repeats the same widths shifted by 10.05: 10.3–12.8, 12.8–18.1 and
				' 18.1–20.1.
				lXIniPrint = lXPagIni + 2.75 * gCen2Pix
				lYPrinted = lPagIni + (1.02 * gCen2Pix)
				lYFinPrint = lPagIni + (2.12 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				lXIniPrint = lXPagIni + 8.05 * gCen2Pix
				lYPrinted = lPagIni + (1.02 * gCen2Pix)
				lYFinPrint = lPagIni + (2.12 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				lXIniPrint = lXPagIni + 12.8 * gCen2Pix
				lYPrinted = lPagIni + (1.02 * gCen2Pix)
				lYFinPrint = lPagIni + (2.12 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				lXIniPrint = lXPagIni + 18.1 * gCen2Pix
				lYPrinted = lPagIni + (1.02 * gCen2Pix)
				lYFinPrint = lPagIni + (2.12 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				vPrtFon = New System.Drawing.Font("Arial",5,FontStyle.Regular)
				' The acknowledgement text is built once and printed in both stubs. The 9.4 width
				' passed is a little narrower than each 9.8-wide stub.
				vTexto = "RECEBEMOS DE " & vRazSoc & " OS PRODUTOS E/OU SERVIÇOS CONSTANTES NA NOTA FISCAL ELETRÔNICA INDICADO AO LADO"
				vPrtPnt.Y = lPagIni + (0.45 * gCen2Pix)
				vPrtPnt.X = lXPagIni + (0.27 * gCen2Pix)
				gfunPrintTexto(vTexto, vPrtPnt, 9.4 * gCen2Pix, vPrtFon, Brushes.Black, "L", e, False)
				vPrtPnt.Y = lPagIni + (0.45 * gCen2Pix)
				vPrtPnt.X = lXPagIni + (10.32 * gCen2Pix)
				gfunPrintTexto(vTexto, vPrtPnt, 9.4 * gCen2Pix, vPrtFon, Brushes.Black, "L", e, False)
				vPrtFon = New System.Drawing.Font("Arial",5,FontStyle.Regular)
				vPrtPnt.Y = lPagIni + (1.05 * gCen2Pix)
				vPrtPnt.X = lXPagIni + (0.28 * gCen2Pix)
				gfunPrintTexto("DATA DE RECEBIMENTO", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				vPrtPnt.Y = lPagIni + (1.05 * gCen2Pix)
				vPrtPnt.X = lXPagIni + (10.35 * gCen2Pix)
				gfunPrintTexto("DATA DE RECEBIMENTO", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				vPrtPnt.Y = lPagIni + (1.05 * gCen2Pix)
				vPrtPnt.X = lXPagIni + (2.78 * gCen2Pix)
				gfunPrintTexto("IDENTIFICAÇÃO E ASSINATURA DO RECEBEDOR", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				vPrtPnt.Y = lPagIni + (1.05 * gCen2Pix)
				vPrtPnt.X = lXPagIni + (12.83 * gCen2Pix)
				gfunPrintTexto("IDENTIFICAÇÃO - EXCLUSIVO TRANSPORTADORA", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				vPrtPnt.Y = lPagIni + (1.05 * gCen2Pix)
				vPrtPnt.X = lXPagIni + (8.05 * gCen2Pix)
				' "NF-e" is centred in a 2-unit span that starts at 8.05. That span covers exactly
				' the last cell, 8.05–10.05, of the left stub. The copy at 18.1 does the same in
				' the right stub.
				gfunPrintTexto("NF-e", vPrtPnt, 2 * gCen2Pix, vPrtFon, Brushes.Black, "C", e, False)
				vPrtPnt.Y = lPagIni + (1.05 * gCen2Pix)
				vPrtPnt.X = lXPagIni + (18.1 * gCen2Pix)
				gfunPrintTexto("NF-e", vPrtPnt, 2 * gCen2Pix, vPrtFon, Brushes.Black, "C", e, False)
			Else
				' Single-stub layout: rules at 0.42 and 2.12 run full width, and the middle rule
				' at 1.27 stops at 16.1. The area from 16.1 to 20.1 stays one tall box for the
				' NF-e number and series captions.
				lYPrinted = lPagIni + 0.42 * gCen2Pix
				lXIniPrint = lXPagIni + 0.25 * gCen2Pix
				lXFinPrint = lXPagIni + 20.1 * gCen2Pix
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
				
				lYPrinted = lPagIni + (1.27 * gCen2Pix)
				lXIniPrint = lXPagIni + 0.25 * gCen2Pix
				lXFinPrint = lXPagIni + 16.1 * gCen2Pix
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
				
				lYPrinted = lPagIni + (2.12 * gCen2Pix)
				lXIniPrint = lXPagIni + 0.25 * gCen2Pix
				lXFinPrint = lXPagIni + 20.1 * gCen2Pix
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
				
				lXIniPrint = lXPagIni + 16.1 * gCen2Pix
				lYPrinted = lPagIni + (0.42 * gCen2Pix)
				lYFinPrint = lPagIni + (2.12 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				' The divider at 4.1 runs only through the lower row, separating the receipt date
				' from the receiver's signature. The outer verticals at 0.25 and 20.1 close the
				' frame.
				lXIniPrint = lXPagIni + 4.1 * gCen2Pix
				lYPrinted = lPagIni + (1.27 * gCen2Pix)
				lYFinPrint = lPagIni + (2.12 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				lXIniPrint = lXPagIni + 0.25 * gCen2Pix
				lYPrinted = lPagIni + (0.42 * gCen2Pix)
				lYFinPrint = lPagIni + (2.12 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				lXIniPrint = lXPagIni + 20.1 * gCen2Pix
				lYPrinted = lPagIni + (0.42 * gCen2Pix)
				lYFinPrint = lPagIni + (2.12 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				vPrtFon = New System.Drawing.Font("Arial",5,FontStyle.Regular)
				vPrtPnt.Y = lPagIni + (0.45 * gCen2Pix)
				vPrtPnt.X = lXPagIni + (0.28 * gCen2Pix)
				gfunPrintTexto("RECEBEMOS DE " & vRazSoc & " OS PRODUTOS E/OU SERVIÇOS CONSTANTES NA NOTA FISCAL ELETRÔNICA INDICADO AO LADO", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				vPrtPnt.Y = lPagIni + (1.3 * gCen2Pix)
				vPrtPnt.X = lXPagIni + (0.28 * gCen2Pix)
				gfunPrintTexto("DATA DE RECEBIMENTO", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				vPrtPnt.Y = lPagIni + (1.3 * gCen2Pix)
				vPrtPnt.X = lXPagIni + (4.13 * gCen2Pix)
				gfunPrintTexto("IDENTIFICAÇÃO E ASSINATURA DO RECEBEDOR", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				vPrtFon = New System.Drawing.Font("Arial",8,FontStyle.Bold)
				vPrtPnt.Y = lPagIni + (0.45 * gCen2Pix)
				vPrtPnt.X = lXPagIni + (16.1 * gCen2Pix)
				gfunPrintTexto("NF-e", vPrtPnt, 4.5 * gCen2Pix, vPrtFon, Brushes.Black, "C", e, False)
				vPrtPnt.Y = lPagIni + (0.9 * gCen2Pix)
				vPrtPnt.X = lXPagIni + (16.1 * gCen2Pix)
				gfunPrintTexto("N°", vPrtPnt, 4.5 * gCen2Pix, vPrtFon, Brushes.Black, "L", e, False)
				vPrtPnt.Y = lPagIni + (1.4 * gCen2Pix)
				vPrtPnt.X = lXPagIni + (16.1 * gCen2Pix)
				gfunPrintTexto("SÉRIE:", vPrtPnt, 4.5 * gCen2Pix, vPrtFon, Brushes.Black, "L", e, False)
			End If 
			' GDI+ measures the 3 and 4 of the cut line's DashPattern in pen widths, so at width 1
			' the line has 3-unit dashes and 4-unit gaps.
			Dim lPenDot As New Pen(Color.FromArgb(255, 0, 0, 0), 1)
			lPenDot.DashStyle = System.Drawing.Drawing2D.DashStyle.Custom
			lPenDot.DashPattern = New Single(){3, 4}
			
			' The dashed cut line sits at 2.33, midway between the stub bottom at 2.12 and the
			' header top at 2.54. It is drawn for either stub layout.
			lYPrinted = lPagIni + (2.33 * gCen2Pix)
			lXIniPrint = lXPagIni + (0.25 * gCen2Pix)
			lXFinPrint = lXPagIni + 20.1 * gCen2Pix
			e.Graphics.DrawLine(lPenDot, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
		End If 
		' The header is drawn on every page, including continuation and correction-letter pages.
		' Its top rule starts at 9.75, so the emitter area to its left has no top border.
		lYPrinted = lPagIni + (2.54 * gCen2Pix)
		lXIniPrint = lXPagIni + 9.75 * gCen2Pix
		lXFinPrint = lXPagIni + 20.1 * gCen2Pix
		e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
		
		lYPrinted = lPagIni + (4.02 * gCen2Pix)
		lXIniPrint = lXPagIni + 12.29 * gCen2Pix
		lXFinPrint = lXPagIni + 20.1 * gCen2Pix
		e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
		
		lYPrinted = lPagIni + (4.02 * gCen2Pix)
		lXIniPrint = lXPagIni + 12.29 * gCen2Pix
		lXFinPrint = lXPagIni + 20.1 * gCen2Pix
		e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
		
		' Rules at 4.87 and 4.98 close the access-key area below its 4.02 top, where the CHAVE DE
		' ACESSO caption sits at 4.05.
		lYPrinted = lPagIni + (4.87 * gCen2Pix)
		lXIniPrint = lXPagIni + 12.29 * gCen2Pix
		lXFinPrint = lXPagIni + 20.1 * gCen2Pix
		e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
		
		lYPrinted = lPagIni + (4.98 * gCen2Pix)
		lXIniPrint = lXPagIni + 12.29 * gCen2Pix
		lXFinPrint = lXPagIni + 20.1 * gCen2Pix
		e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
		
		' Full-width rules at 6.46, 7.31 and 8.16 make two rows 0.85 tall: nature of operation
		' with the protocol, then the three registration fields. Most boxes further down use the
		' same 0.85 row height.
		lYPrinted = lPagIni + (6.46 * gCen2Pix)
		lXIniPrint = lXPagIni + (0.25 * gCen2Pix)
		lXFinPrint = lXPagIni + 20.1 * gCen2Pix
		e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
		
		lYPrinted = lPagIni + (7.31 * gCen2Pix)
		lXIniPrint = lXPagIni + (0.25 * gCen2Pix)
		lXFinPrint = lXPagIni + 20.1 * gCen2Pix
		e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
		
		lYPrinted = lPagIni + (8.16 * gCen2Pix)
		lXIniPrint = lXPagIni + (0.25 * gCen2Pix)
		lXFinPrint = lXPagIni + 20.1 * gCen2Pix
		e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
		
		' The 9.75 divider stops at 6.46, while 12.29 continues to 7.31 to split nature of
		' operation from the protocol cell. The left frame starts only at 6.46, so the logo area
		' above it is left without a border.
		lXIniPrint = lXPagIni + 9.75 * gCen2Pix
		lYPrinted = lPagIni + (2.54 * gCen2Pix)
		lYFinPrint = lPagIni + (6.46 * gCen2Pix)
		e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
		
		lXIniPrint = lXPagIni + 12.29 * gCen2Pix
		lYPrinted = lPagIni + (2.54 * gCen2Pix)
		lYFinPrint = lPagIni + (7.31 * gCen2Pix)
		e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
		
		' The dividers at 7.11 and 13.97 split the registration row into the three cells whose
		' captions start 0.03 to their right, at 7.14 and 14, with the first at 0.28.
		lXIniPrint = lXPagIni + 7.11 * gCen2Pix
		lYPrinted = lPagIni + (7.31 * gCen2Pix)
		lYFinPrint = lPagIni + (8.16 * gCen2Pix)
		e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
		
		lXIniPrint = lXPagIni + 13.97 * gCen2Pix
		lYPrinted = lPagIni + (7.31 * gCen2Pix)
		lYFinPrint = lPagIni + (8.16 * gCen2Pix)
		e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
		
		lXIniPrint = lXPagIni + 0.25 * gCen2Pix
		lYPrinted = lPagIni + (6.46 * gCen2Pix)
		lYFinPrint = lPagIni + (8.16 * gCen2Pix)
		e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
		
		lXIniPrint = lXPagIni + 20.1 * gCen2Pix
		lYPrinted = lPagIni + (2.54 * gCen2Pix)
		lYFinPrint = lPagIni + (8.16 * gCen2Pix)
		e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
		
		' DrawRectangle takes a width and height, so lXFinPrint and lYFinPrint hold a 0.45 by 0.6
		' size here, not end points. The box sits just right of the 0 - ENTRADA / 1 - SAÍDA labels
		' printed at 9.9.
		lXIniPrint = lXPagIni + 11.6 * gCen2Pix
		lYPrinted = lPagIni + (4.17 * gCen2Pix)
		lXFinPrint = 0.45 * gCen2Pix
		lYFinPrint = 0.6 * gCen2Pix
		e.Graphics.DrawRectangle(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYFinPrint)
		
		' The Y offset is passed before the X offset: the first value builds on lPagIni and the
		' second on lXPagIni. A 3.2 by 3.2 area is given, converted with CInt, together with the
		' company sequence used in the query.
		Call mSubPrintLogo(e, lPagIni + 2.5 * gCen2Pix, lXPagIni + 0.3 * gCen2Pix, CInt(3.2 * gCen2Pix), CInt(3.2 * gCen2Pix), gnSeqEmp)
		
		' Draft printing leaves out the DANFE title, the three "documento auxiliar" lines, the
		' access-key caption and the protocol caption. The other header captions still print.
		If Not gParImpRasc Then
			vPrtFon = New System.Drawing.Font("Arial",8,FontStyle.Bold)
			vPrtPnt.Y = lPagIni + (2.57 * gCen2Pix)
			vPrtPnt.X = lXPagIni + 9.75 * gCen2Pix
			' "DANFE" is centred over 2.5 units from 9.75, which covers the box between the
			' dividers at 9.75 and 12.29.
			gfunPrintTexto("DANFE", vPrtPnt, 2.5 * gCen2Pix, vPrtFon, Brushes.Black, "C", e, False)
		End If 
		
		vPrtFon = New System.Drawing.Font("Arial",10,FontStyle.Bold)
		vPrtPnt.Y = lPagIni + (5.2 * gCen2Pix)
		vPrtPnt.X = lXPagIni + 9.75 * gCen2Pix
		gfunPrintTexto("N°", vPrtPnt, 2.5 * gCen2Pix, vPrtFon, Brushes.Black, "L", e, False)
		
		If Not gParImpRasc Then
			vPrtFon = New System.Drawing.Font("Arial",6,FontStyle.Bold)
			vPrtPnt.Y = lPagIni + (3.07 * gCen2Pix)
			vPrtPnt.X = lXPagIni + 9.72 * gCen2Pix
			gfunPrintTexto("DOCUMENTO AUXILIAR", vPrtPnt, 2.7 * gCen2Pix, vPrtFon, Brushes.Black, "C", e, False)
			vPrtPnt.Y = lPagIni + (3.32 * gCen2Pix)
			vPrtPnt.X = lXPagIni + 9.72 * gCen2Pix
			gfunPrintTexto("DA NOTA FISCAL", vPrtPnt, 2.7 * gCen2Pix, vPrtFon, Brushes.Black, "C", e, False)
			vPrtPnt.Y = lPagIni + (3.57 * gCen2Pix)
			vPrtPnt.X = lXPagIni + 9.72 * gCen2Pix
			gfunPrintTexto("ELETRÔNICA", vPrtPnt, 2.7 * gCen2Pix, vPrtFon, Brushes.Black, "C", e, False)
		End If
		
		vPrtFon = New System.Drawing.Font("Arial",6,FontStyle.Regular)
		vPrtPnt.Y = lPagIni + (4.17 * gCen2Pix)
		vPrtPnt.X = lXPagIni + 9.9 * gCen2Pix
		gfunPrintTexto("0 - ENTRADA", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
		vPrtPnt.Y = lPagIni + (4.5 * gCen2Pix)
		vPrtPnt.X = lXPagIni + 9.9 * gCen2Pix
		gfunPrintTexto("1 - SAÍDA", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
		vPrtPnt.Y = lPagIni + (5.7 * gCen2Pix)
		vPrtPnt.X = lXPagIni + 9.75 * gCen2Pix
		gfunPrintTexto("SERIE", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
		vPrtPnt.Y = lPagIni + (6.05 * gCen2Pix)
		vPrtPnt.X = lXPagIni + 9.75 * gCen2Pix
		gfunPrintTexto("FOLHA", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
		
		If Not gParImpRasc Then
			vPrtPnt.Y = lPagIni + (4.05 * gCen2Pix)
			vPrtPnt.X = lXPagIni + 12.32 * gCen2Pix
			gfunPrintTexto("CHAVE DE ACESSO", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
		End If
		
		vPrtFon = New System.Drawing.Font("Arial",5,FontStyle.Regular)
		vPrtPnt.Y = lPagIni + (6.49 * gCen2Pix)
		vPrtPnt.X = lXPagIni + 0.28 * gCen2Pix
		gfunPrintTexto("NATUREZA DA OPERAÇÃO", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
		
		' In contingency, the cell to the right of 12.29 is captioned "DADOS DA NF-e" instead of
		' the authorisation protocol.
		If Not gParImpRasc Then
			If mnContig Then
				vTexto = "DADOS DA NF-e"
			Else
				vTexto = "PROTOCOLO DE AUTORIZAÇÃO DE USO"
			End If
			vPrtPnt.Y = lPagIni + (6.49 * gCen2Pix)
			vPrtPnt.X = lXPagIni + 12.32 * gCen2Pix
			gfunPrintTexto(vTexto, vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
		End If
		
		vPrtPnt.Y = lPagIni + (7.34 * gCen2Pix)
		vPrtPnt.X = lXPagIni + 0.28 * gCen2Pix
		gfunPrintTexto("INSCRIÇÃO ESTADUAL", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
		vPrtPnt.Y = lPagIni + (7.34 * gCen2Pix)
		vPrtPnt.X = lXPagIni + 7.14 * gCen2Pix
		gfunPrintTexto("INSCRIÇÃO ESTADUAL DO SUBST.TRIBUT.", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
		vPrtPnt.Y = lPagIni + (7.34 * gCen2Pix)
		vPrtPnt.X = lXPagIni + 14 * gCen2Pix
		gfunPrintTexto("CNPJ", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
		
		' The correction-letter form replaces all sections below the header. In this branch no
		' product grid or additional-data box is drawn, whatever vFlaPagAdi holds.
		If vFlaImpCCe Then
			' The title band is 8.58–9.42. The event/protocol row is 9.52–10.37, split at 7.75.
			' The conditions box is 10.47–13.67 and the correction box 13.77–15.87. Each box is
			' framed separately, with a 0.1-unit gap between them.
			lYPrinted = lPagIni + (8.58 * gCen2Pix)
			lXIniPrint = lXPagIni + 0.25 * gCen2Pix
			lXFinPrint = lXPagIni + 20.1 * gCen2Pix
			e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
			
			lYPrinted = lPagIni + (9.42 * gCen2Pix)
			lXIniPrint = lXPagIni + 0.25 * gCen2Pix
			lXFinPrint = lXPagIni + 20.1 * gCen2Pix
			e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
			
			vPrtFon = New System.Drawing.Font("Arial",14,FontStyle.Bold)
			vPrtPnt.Y = lPagIni + (8.68 * gCen2Pix)
			vPrtPnt.X = lXPagIni + 0.28 * gCen2Pix
			' The title is centred across 20.2 units from 0.28, spanning the full page width like
			' the grey stamps.
			gfunPrintTexto("CC-e - Carta de Correção Eletrônica", vPrtPnt, 20.2 * gCen2Pix, vPrtFon, Brushes.Black, "C", e, False)
			
			lXIniPrint = lXPagIni + 0.25 * gCen2Pix
			lYPrinted = lPagIni + (8.58 * gCen2Pix)
			lYFinPrint = lPagIni + (9.42 * gCen2Pix)
			e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
			
			lXIniPrint = lXPagIni + 20.1 * gCen2Pix
			lYPrinted = lPagIni + (8.58 * gCen2Pix)
			lYFinPrint = lPagIni + (9.42 * gCen2Pix)
			e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
			
			lYPrinted = lPagIni + (9.52 * gCen2Pix)
			lXIniPrint = lXPagIni + 0.25 * gCen2Pix
			lXFinPrint = lXPagIni + 20.1 * gCen2Pix
			e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
			
			lYPrinted = lPagIni + (10.37 * gCen2Pix)
			lXIniPrint = lXPagIni + 0.25 * gCen2Pix
			lXFinPrint = lXPagIni + 20.1 * gCen2Pix
			e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
			
			lXIniPrint = lXPagIni + 0.25 * gCen2Pix
			lYPrinted = lPagIni + (9.52 * gCen2Pix)
			lYFinPrint = lPagIni + (10.37 * gCen2Pix)
			e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
			
			lXIniPrint = lXPagIni + 7.75 * gCen2Pix
			lYPrinted = lPagIni + (9.52 * gCen2Pix)
			lYFinPrint = lPagIni + (10.37 * gCen2Pix)
			e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
			
			lXIniPrint = lXPagIni + 20.1 * gCen2Pix
			lYPrinted = lPagIni + (9.52 * gCen2Pix)
			lYFinPrint = lPagIni + (10.37 * gCen2Pix)
			e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
			
			vPrtFon = New System.Drawing.Font("Arial",5,FontStyle.Regular)
			vPrtPnt.Y = lPagIni + (9.55 * gCen2Pix)
			vPrtPnt.X = lXPagIni + 0.28 * gCen2Pix
			gfunPrintTexto("EVENTO", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
			
			vPrtPnt.Y = lPagIni + (9.55 * gCen2Pix)
			vPrtPnt.X = lXPagIni + 7.78 * gCen2Pix
			gfunPrintTexto("PROTOCOLO DE AUTORIZAÇÃO DE USO", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
			
			lYPrinted = lPagIni + (10.47 * gCen2Pix)
			lXIniPrint = lXPagIni + (0.25 * gCen2Pix)
			lXFinPrint = lXPagIni + 20.1 * gCen2Pix
			e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
			
			lYPrinted = lPagIni + (13.67 * gCen2Pix)
			lXIniPrint = lXPagIni + (0.25 * gCen2Pix)
			lXFinPrint = lXPagIni + 20.1 * gCen2Pix
			e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
			
			lXIniPrint = lXPagIni + 0.25 * gCen2Pix
			lYPrinted = lPagIni + (10.47 * gCen2Pix)
			lYFinPrint = lPagIni + (13.67 * gCen2Pix)
			e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
			
			lXIniPrint = lXPagIni + 20.1 * gCen2Pix
			lYPrinted = lPagIni + (10.47 * gCen2Pix)
			lYFinPrint = lPagIni + (13.67 * gCen2Pix)
			e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
			
			vPrtFon = New System.Drawing.Font("Arial",5,FontStyle.Regular)
			vPrtPnt.Y = lPagIni + (10.5 * gCen2Pix)
			vPrtPnt.X = lXPagIni + 0.28 * gCen2Pix
			gfunPrintTexto("CONDIÇÕES DE USO", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
			
			lYPrinted = lPagIni + (13.77 * gCen2Pix)
			lXIniPrint = lXPagIni + (0.25 * gCen2Pix)
			lXFinPrint = lXPagIni + 20.1 * gCen2Pix
			e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
			
			lYPrinted = lPagIni + (15.87 * gCen2Pix)
			lXIniPrint = lXPagIni + (0.25 * gCen2Pix)
			lXFinPrint = lXPagIni + 20.1 * gCen2Pix
			e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
			
			lXIniPrint = lXPagIni + 0.25 * gCen2Pix
			lYPrinted = lPagIni + (13.77 * gCen2Pix)
			lYFinPrint = lPagIni + (15.87 * gCen2Pix)
			e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
			
			lXIniPrint = lXPagIni + 20.1 * gCen2Pix
			lYPrinted = lPagIni + (13.77 * gCen2Pix)
			lYFinPrint = lPagIni + (15.87 * gCen2Pix)
			e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
			
			vPrtFon = New System.Drawing.Font("Arial",5,FontStyle.Regular)
			vPrtPnt.Y = lPagIni + (13.8 * gCen2Pix)
			vPrtPnt.X = lXPagIni + 0.28 * gCen2Pix
			gfunPrintTexto("CORREÇÃO", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
		Else
			' The recipient, invoice, tax and transport boxes exist only on a first page. A
			' continuation page goes straight to the product grid.
			If Not vFlaPagAdi Then
				' Recipient box: three rows at 8.58, 9.43, 10.28 and 11.09. The first two rows are
				' 0.85 tall and the last is 0.81.
				lYPrinted = lPagIni + (8.58 * gCen2Pix)
				lXIniPrint = lXPagIni + 0.25 * gCen2Pix
				lXFinPrint = lXPagIni + 20.1 * gCen2Pix
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
				
				lYPrinted = lPagIni + (9.43 * gCen2Pix)
				lXIniPrint = lXPagIni + 0.25 * gCen2Pix
				lXFinPrint = lXPagIni + 20.1 * gCen2Pix
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
				
				lYPrinted = lPagIni + (10.28 * gCen2Pix)
				lXIniPrint = lXPagIni + 0.25 * gCen2Pix
				lXFinPrint = lXPagIni + 20.1 * gCen2Pix
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
				
				lYPrinted = lPagIni + (11.09 * gCen2Pix)
				lXIniPrint = lXPagIni + 0.25 * gCen2Pix
				lXFinPrint = lXPagIni + 20.1 * gCen2Pix
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
				
				' Each row has its own dividers. 12.57 splits name from CNPJ in the first row, and
				' 17.4 runs through all three rows to form the date/time column. 10.41 and 15.24
				' split the address row. 7.36, 11.42 and 12.56 split the city row.
				lXIniPrint = lXPagIni + 12.57 * gCen2Pix
				lYPrinted = lPagIni + (8.58 * gCen2Pix)
				lYFinPrint = lPagIni + (9.43 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				lXIniPrint = lXPagIni + 17.4 * gCen2Pix
				lYPrinted = lPagIni + (8.58 * gCen2Pix)
				lYFinPrint = lPagIni + (11.09 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				lXIniPrint = lXPagIni + 10.41 * gCen2Pix
				lYPrinted = lPagIni + (9.43 * gCen2Pix)
				lYFinPrint = lPagIni + (10.28 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				lXIniPrint = lXPagIni + 15.24 * gCen2Pix
				lYPrinted = lPagIni + (9.43 * gCen2Pix)
				lYFinPrint = lPagIni + (10.28 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				lXIniPrint = lXPagIni + 7.36 * gCen2Pix
				lYPrinted = lPagIni + (10.28 * gCen2Pix)
				lYFinPrint = lPagIni + (11.09 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				lXIniPrint = lXPagIni + 11.42 * gCen2Pix
				lYPrinted = lPagIni + (10.28 * gCen2Pix)
				lYFinPrint = lPagIni + (11.09 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				lXIniPrint = lXPagIni + 12.56 * gCen2Pix
				lYPrinted = lPagIni + (10.28 * gCen2Pix)
				lYFinPrint = lPagIni + (11.09 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				lXIniPrint = lXPagIni + 0.25 * gCen2Pix
				lYPrinted = lPagIni + (8.58 * gCen2Pix)
				lYFinPrint = lPagIni + (11.09 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				lXIniPrint = lXPagIni + 20.1 * gCen2Pix
				lYPrinted = lPagIni + (8.58 * gCen2Pix)
				lYFinPrint = lPagIni + (11.09 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				' A section title is printed about 0.35 units above its box. Examples: 8.22 for
				' the box at 8.58, 11.16 for 11.51, 12.41 for 12.78, 14.56 for 14.9, and
				' yBottomQuadProd - 0.32 for the product grid.
				vPrtFon = New System.Drawing.Font("Arial",6,FontStyle.Bold)
				vPrtPnt.Y = lPagIni + (8.22 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 0.28 * gCen2Pix
				gfunPrintTexto("DESTINATÁRIO / REMETENTE", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				
				vPrtFon = New System.Drawing.Font("Arial",5,FontStyle.Regular)
				vPrtPnt.Y = lPagIni + (8.61 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 0.28 * gCen2Pix
				gfunPrintTexto("NOME/RAZÃO SOCIAL", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				
				vPrtPnt.Y = lPagIni + (8.61 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 12.6 * gCen2Pix
				gfunPrintTexto("C.N.P.J./C.P.F.", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				
				vPrtPnt.Y = lPagIni + (8.61 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 17.43 * gCen2Pix
				gfunPrintTexto("DATA DA EMISSÃO", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				
				vPrtPnt.Y = lPagIni + (9.46 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 0.28 * gCen2Pix
				gfunPrintTexto("ENDEREÇO", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				
				vPrtPnt.Y = lPagIni + (9.46 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 10.44 * gCen2Pix
				gfunPrintTexto("BAIRRO/DISTRITO", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				
				vPrtPnt.Y = lPagIni + (9.46 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 15.27 * gCen2Pix
				gfunPrintTexto("CEP", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				
				vPrtPnt.Y = lPagIni + (9.46 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 17.43 * gCen2Pix
				gfunPrintTexto("DATA DE ENTRADA/SAIDA", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				
				vPrtPnt.Y = lPagIni + (10.31 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 0.28 * gCen2Pix
				gfunPrintTexto("MUNICÍPIO", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				
				vPrtPnt.Y = lPagIni + (10.31 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 7.39 * gCen2Pix
				gfunPrintTexto("FONE/FAX", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				
				vPrtPnt.Y = lPagIni + (10.31 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 11.45 * gCen2Pix
				gfunPrintTexto("UF", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				
				vPrtPnt.Y = lPagIni + (10.31 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 12.59 * gCen2Pix
				gfunPrintTexto("INSCRIÇÃO ESTADUAL", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				
				vPrtPnt.Y = lPagIni + (10.31 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 17.43 * gCen2Pix
				gfunPrintTexto("HORA DA SAIDA", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				
				' The invoice box is one 0.85-tall row from 11.51 to 12.36, cut into four 5-unit
				' cells at 5.25, 10.25 and 15.25.
				lYPrinted = lPagIni + (11.51 * gCen2Pix)
				lXIniPrint = lXPagIni + 0.25 * gCen2Pix
				lXFinPrint = lXPagIni + 20.1 * gCen2Pix
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
				
				lYPrinted = lPagIni + (12.36 * gCen2Pix)
				lXIniPrint = lXPagIni + 0.25 * gCen2Pix
				lXFinPrint = lXPagIni + 20.1 * gCen2Pix
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
				
				lXIniPrint = lXPagIni + 0.25 * gCen2Pix
				lYPrinted = lPagIni + (11.51 * gCen2Pix)
				lYFinPrint = lPagIni + (12.36 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				lXIniPrint = lXPagIni + 5.25 * gCen2Pix
				lYPrinted = lPagIni + (11.51 * gCen2Pix)
				lYFinPrint = lPagIni + (12.36 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				lXIniPrint = lXPagIni + 10.25 * gCen2Pix
				lYPrinted = lPagIni + (11.51 * gCen2Pix)
				lYFinPrint = lPagIni + (12.36 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				lXIniPrint = lXPagIni + 15.25 * gCen2Pix
				lYPrinted = lPagIni + (11.51 * gCen2Pix)
				lYFinPrint = lPagIni + (12.36 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				lXIniPrint = lXPagIni + 20.1 * gCen2Pix
				lYPrinted = lPagIni + (11.51 * gCen2Pix)
				lYFinPrint = lPagIni + (12.36 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				vPrtFon = New System.Drawing.Font("Arial",6,FontStyle.Bold)
				vPrtPnt.Y = lPagIni + (11.16 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 0.28 * gCen2Pix
				gfunPrintTexto("FATURA/DUPLICATA", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				
				' The tax box has rows 12.78–13.63 and 13.63–14.48. The first row's dividers at
				' 4.31, 8.37, 12.43 and 16.49 are about 4.06 apart, giving five equal cells.
				lYPrinted = lPagIni + (12.78 * gCen2Pix)
				lXIniPrint = lXPagIni + 0.25 * gCen2Pix
				lXFinPrint = lXPagIni + 20.1 * gCen2Pix
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
				
				lYPrinted = lPagIni + (13.63 * gCen2Pix)
				lXIniPrint = lXPagIni + 0.25 * gCen2Pix
				lXFinPrint = lXPagIni + 20.1 * gCen2Pix
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
				
				lYPrinted = lPagIni + (14.48 * gCen2Pix)
				lXIniPrint = lXPagIni + 0.25 * gCen2Pix
				lXFinPrint = lXPagIni + 20.1 * gCen2Pix
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
				
				lXIniPrint = lXPagIni + 4.31 * gCen2Pix
				lYPrinted = lPagIni + (12.78 * gCen2Pix)
				lYFinPrint = lPagIni + (13.63 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				lXIniPrint = lXPagIni + 8.37 * gCen2Pix
				lYPrinted = lPagIni + (12.78 * gCen2Pix)
				lYFinPrint = lPagIni + (13.63 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				lXIniPrint = lXPagIni + 12.43 * gCen2Pix
				lYPrinted = lPagIni + (12.78 * gCen2Pix)
				lYFinPrint = lPagIni + (13.63 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				lXIniPrint = lXPagIni + 16.49 * gCen2Pix
				lYPrinted = lPagIni + (12.78 * gCen2Pix)
				lYFinPrint = lPagIni + (13.63 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				' With vFlaImp = 1 the second tax row gets six dividers about 2.83 apart, for
				' seven cells (19.85 / 7 ≈ 2.84). Any other value draws five dividers 3.3 apart,
				' for six cells (19.85 / 6 ≈ 3.31). The caption X values below must stay 0.03
				' right of these dividers.
				If vFlaImp = 1 Then
					lXIniPrint = lXPagIni + 3.08 * gCen2Pix
					lYPrinted = lPagIni + (13.63 * gCen2Pix)
					lYFinPrint = lPagIni + (14.48 * gCen2Pix)
					e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
					
					lXIniPrint = lXPagIni + 5.91 * gCen2Pix
					lYPrinted = lPagIni + (13.63 * gCen2Pix)
					lYFinPrint = lPagIni + (14.48 * gCen2Pix)
					e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
					
					lXIniPrint = lXPagIni + 8.74 * gCen2Pix
					lYPrinted = lPagIni + (13.63 * gCen2Pix)
					lYFinPrint = lPagIni + (14.48 * gCen2Pix)
					e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
					
					lXIniPrint = lXPagIni + 11.57 * gCen2Pix
					lYPrinted = lPagIni + (13.63 * gCen2Pix)
					lYFinPrint = lPagIni + (14.48 * gCen2Pix)
					e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
					
					lXIniPrint = lXPagIni + 14.4 * gCen2Pix
					lYPrinted = lPagIni + (13.63 * gCen2Pix)
					lYFinPrint = lPagIni + (14.48 * gCen2Pix)
					e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
					
					lXIniPrint = lXPagIni + 17.23 * gCen2Pix
					lYPrinted = lPagIni + (13.63 * gCen2Pix)
					lYFinPrint = lPagIni + (14.48 * gCen2Pix)
					e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
					
					' The outer tax-box verticals are repeated in both branches, so each layout
					' closes its own frame over 12.78–14.48.
					lXIniPrint = lXPagIni + 0.25 * gCen2Pix
					lYPrinted = lPagIni + (12.78 * gCen2Pix)
					lYFinPrint = lPagIni + (14.48 * gCen2Pix)
					e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
					
					lXIniPrint = lXPagIni + 20.1 * gCen2Pix
					lYPrinted = lPagIni + (12.78 * gCen2Pix)
					lYFinPrint = lPagIni + (14.48 * gCen2Pix)
					e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				Else
					lXIniPrint = lXPagIni + 3.55 * gCen2Pix
					lYPrinted = lPagIni + (13.63 * gCen2Pix)
					lYFinPrint = lPagIni + (14.48 * gCen2Pix)
					e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
					
					lXIniPrint = lXPagIni + 6.85 * gCen2Pix
					lYPrinted = lPagIni + (13.63 * gCen2Pix)
					lYFinPrint = lPagIni + (14.48 * gCen2Pix)
					e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
					
					lXIniPrint = lXPagIni + 10.15 * gCen2Pix
					lYPrinted = lPagIni + (13.63 * gCen2Pix)
					lYFinPrint = lPagIni + (14.48 * gCen2Pix)
					e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
					
					lXIniPrint = lXPagIni + 13.45 * gCen2Pix
					lYPrinted = lPagIni + (13.63 * gCen2Pix)
					lYFinPrint = lPagIni + (14.48 * gCen2Pix)
					e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
					
					lXIniPrint = lXPagIni + 16.75 * gCen2Pix
					lYPrinted = lPagIni + (13.63 * gCen2Pix)
					lYFinPrint = lPagIni + (14.48 * gCen2Pix)
					e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
					
					lXIniPrint = lXPagIni + 0.25 * gCen2Pix
					lYPrinted = lPagIni + (12.78 * gCen2Pix)
					lYFinPrint = lPagIni + (14.48 * gCen2Pix)
					e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
					
					lXIniPrint = lXPagIni + 20.1 * gCen2Pix
					lYPrinted = lPagIni + (12.78 * gCen2Pix)
					lYFinPrint = lPagIni + (14.48 * gCen2Pix)
					e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				End If 
				vPrtFon = New System.Drawing.Font("Arial",6,FontStyle.Bold)
				vPrtPnt.Y = lPagIni + (12.41 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 0.28 * gCen2Pix
				gfunPrintTexto("CÁLCULO DO IMPOSTO", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				
				vPrtFon = New System.Drawing.Font("Arial",5,FontStyle.Regular)
				vPrtPnt.Y = lPagIni + (12.81 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 0.28 * gCen2Pix
				gfunPrintTexto("BASE DE CÁLCULO DO I.C.M.S.", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				
				vPrtPnt.Y = lPagIni + (12.81 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 4.34 * gCen2Pix
				gfunPrintTexto("VALOR DO I.C.M.S.", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				
				vPrtPnt.Y = lPagIni + (12.81 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 8.4 * gCen2Pix
				gfunPrintTexto("BASE DE CÁLCULO DO ICMS.ST", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				
				vPrtPnt.Y = lPagIni + (12.81 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 12.46 * gCen2Pix
				gfunPrintTexto("VALOR DO I.C.M.S. SUBSTITUIÇÃO", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				
				vPrtPnt.Y = lPagIni + (12.81 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 16.52 * gCen2Pix
				gfunPrintTexto("VALOR TOTAL DOS PRODUTOS", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				
				' The seven-cell captions add "VALOR II" first and shift every other caption left
				' to its narrower cell. Example: VALOR DO FRETE moves from 0.28 to 3.11.
				If vFlaImp = 1 Then
					vPrtPnt.Y = lPagIni + (13.69 * gCen2Pix)
					vPrtPnt.X = lXPagIni + 0.28 * gCen2Pix
					gfunPrintTexto("VALOR II", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
					
					vPrtPnt.Y = lPagIni + (13.69 * gCen2Pix)
					vPrtPnt.X = lXPagIni + 3.11 * gCen2Pix
					gfunPrintTexto("VALOR DO FRETE", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
					
					vPrtPnt.Y = lPagIni + (13.69 * gCen2Pix)
					vPrtPnt.X = lXPagIni + 5.94 * gCen2Pix
					gfunPrintTexto("VALOR DO SEGURO", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
					
					vPrtPnt.Y = lPagIni + (13.69 * gCen2Pix)
					vPrtPnt.X = lXPagIni + 8.77 * gCen2Pix
					gfunPrintTexto("DESCONTO", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
					
					vPrtPnt.Y = lPagIni + (13.69 * gCen2Pix)
					vPrtPnt.X = lXPagIni + 11.6 * gCen2Pix
					gfunPrintTexto("OUTRAS DESP.ACESSORIAS", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
					
					vPrtPnt.Y = lPagIni + (13.69 * gCen2Pix)
					vPrtPnt.X = lXPagIni + 14.43 * gCen2Pix
					gfunPrintTexto("VALOR TOTAL DO IPI", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
					
					vPrtPnt.Y = lPagIni + (13.69 * gCen2Pix)
					vPrtPnt.X = lXPagIni + 17.26 * gCen2Pix
					gfunPrintTexto("VALOR TOTAL DA NOTA", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				Else
					vPrtPnt.Y = lPagIni + (13.69 * gCen2Pix)
					vPrtPnt.X = lXPagIni + 0.28 * gCen2Pix
					gfunPrintTexto("VALOR DO FRETE", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
					
					vPrtPnt.Y = lPagIni + (13.69 * gCen2Pix)
					vPrtPnt.X = lXPagIni + 3.58 * gCen2Pix
					gfunPrintTexto("VALOR DO SEGURO", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
					
					vPrtPnt.Y = lPagIni + (13.69 * gCen2Pix)
					vPrtPnt.X = lXPagIni + 6.88 * gCen2Pix
					gfunPrintTexto("DESCONTO", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
					
					vPrtPnt.Y = lPagIni + (13.69 * gCen2Pix)
					vPrtPnt.X = lXPagIni + 10.18 * gCen2Pix
					gfunPrintTexto("OUTRAS DESP.ACESSORIAS", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
					
					vPrtPnt.Y = lPagIni + (13.69 * gCen2Pix)
					vPrtPnt.X = lXPagIni + 13.48 * gCen2Pix
					gfunPrintTexto("VALOR TOTAL DO IPI", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
					
					vPrtPnt.Y = lPagIni + (13.69 * gCen2Pix)
					vPrtPnt.X = lXPagIni + 16.78 * gCen2Pix
					gfunPrintTexto("VALOR TOTAL DA NOTA", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				End If 
				
				' Transport box: rows 14.9–15.75, 15.75–16.6 and 16.6–17.45, each 0.85 tall.
				lYPrinted = lPagIni + (14.9 * gCen2Pix)
				lXIniPrint = lXPagIni + (0.25 * gCen2Pix)
				lXFinPrint = lXPagIni + 20.1 * gCen2Pix
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
				
				lYPrinted = lPagIni + (15.75 * gCen2Pix)
				lXIniPrint = lXPagIni + (0.25 * gCen2Pix)
				lXFinPrint = lXPagIni + 20.1 * gCen2Pix
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
				
				lYPrinted = lPagIni + (16.6 * gCen2Pix)
				lXIniPrint = lXPagIni + (0.25 * gCen2Pix)
				lXFinPrint = lXPagIni + 20.1 * gCen2Pix
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
				
				lYPrinted = lPagIni + (17.45 * gCen2Pix)
				lXIniPrint = lXPagIni + (0.25 * gCen2Pix)
				lXFinPrint = lXPagIni + 20.1 * gCen2Pix
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
				
				' 9.27 runs through all three rows. 12.06 and 13.84 split only the first row, for
				' the ANTT code and plate. 16.13 and 16.89 run through the first two rows to make
				' a 0.76-wide UF column. The volumes row has its own dividers at 3.17, 6.22, 14.1
				' and 17.53.
				lXIniPrint = lXPagIni + 9.27 * gCen2Pix
				lYPrinted = lPagIni + (14.9 * gCen2Pix)
				lYFinPrint = lPagIni + (17.45 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				lXIniPrint = lXPagIni + 12.06 * gCen2Pix
				lYPrinted = lPagIni + (14.9 * gCen2Pix)
				lYFinPrint = lPagIni + (15.75 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				lXIniPrint = lXPagIni + 13.84 * gCen2Pix
				lYPrinted = lPagIni + (14.9 * gCen2Pix)
				lYFinPrint = lPagIni + (15.75 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				lXIniPrint = lXPagIni + 16.13 * gCen2Pix
				lYPrinted = lPagIni + (14.9 * gCen2Pix)
				lYFinPrint = lPagIni + (16.6 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				lXIniPrint = lXPagIni + 16.89 * gCen2Pix
				lYPrinted = lPagIni + (14.9 * gCen2Pix)
				lYFinPrint = lPagIni + (16.6 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				lXIniPrint = lXPagIni + 3.17 * gCen2Pix
				lYPrinted = lPagIni + (16.6 * gCen2Pix)
				lYFinPrint = lPagIni + (17.45 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				lXIniPrint = lXPagIni + 6.22 * gCen2Pix
				lYPrinted = lPagIni + (16.6 * gCen2Pix)
				lYFinPrint = lPagIni + (17.45 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				lXIniPrint = lXPagIni + 14.1 * gCen2Pix
				lYPrinted = lPagIni + (16.6 * gCen2Pix)
				lYFinPrint = lPagIni + (17.45 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				lXIniPrint = lXPagIni + 17.53 * gCen2Pix
				lYPrinted = lPagIni + (16.6 * gCen2Pix)
				lYFinPrint = lPagIni + (17.45 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				lXIniPrint = lXPagIni + 0.25 * gCen2Pix
				lYPrinted = lPagIni + (14.9 * gCen2Pix)
				lYFinPrint = lPagIni + (17.45 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				lXIniPrint = lXPagIni + 20.1 * gCen2Pix
				lYPrinted = lPagIni + (14.9 * gCen2Pix)
				lYFinPrint = lPagIni + (17.45 * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				' Again width and height: a 0.5 by 0.6 box right of the "FRETE POR CONTA" options
				' printed at 9.3.
				lXIniPrint = lXPagIni + 11.4 * gCen2Pix
				lYPrinted = lPagIni + (15.01 * gCen2Pix)
				lXFinPrint = 0.5 * gCen2Pix
				lYFinPrint = 0.6 * gCen2Pix
				e.Graphics.DrawRectangle(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYFinPrint)
				
				vPrtFon = New System.Drawing.Font("Arial",6,FontStyle.Bold)
				vPrtPnt.Y = lPagIni + (14.56 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 0.28 * gCen2Pix
				gfunPrintTexto("TRANSPORTADOR/VOLUMES TRANSPORTADOS", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				
				vPrtFon = New System.Drawing.Font("Arial",5,FontStyle.Regular)
				vPrtPnt.Y = lPagIni + (14.93 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 0.28 * gCen2Pix
				gfunPrintTexto("NOME/RAZÃO SOCIAL", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				
				vPrtPnt.Y = lPagIni + (14.93 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 9.3 * gCen2Pix
				gfunPrintTexto("FRETE POR CONTA", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				
				vPrtPnt.Y = lPagIni + (15.18 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 9.3 * gCen2Pix
				gfunPrintTexto("0 - EMITENTE", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				
				vPrtPnt.Y = lPagIni + (15.43 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 9.3 * gCen2Pix
				gfunPrintTexto("1 - DESTINATÁRIO", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				
				vPrtPnt.Y = lPagIni + (14.93 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 12.09 * gCen2Pix
				gfunPrintTexto("CODIGO ANTT", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				
				vPrtPnt.Y = lPagIni + (14.93 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 13.87 * gCen2Pix
				gfunPrintTexto("PLACA DO VEICULO", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				
				vPrtPnt.Y = lPagIni + (14.93 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 16.16 * gCen2Pix
				gfunPrintTexto("UF", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				
				vPrtPnt.Y = lPagIni + (14.93 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 16.92 * gCen2Pix
				gfunPrintTexto("CNPJ/CPF", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				
				vPrtPnt.Y = lPagIni + (15.78 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 0.28 * gCen2Pix
				gfunPrintTexto("ENDEREÇO", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				
				vPrtPnt.Y = lPagIni + (15.78 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 9.3 * gCen2Pix
				gfunPrintTexto("MUNICIPIO", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				
				vPrtPnt.Y = lPagIni + (15.78 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 16.16 * gCen2Pix
				gfunPrintTexto("UF", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				
				vPrtPnt.Y = lPagIni + (15.78 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 16.92 * gCen2Pix
				gfunPrintTexto("INSCRIÇÃO ESTADUAL", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				
				vPrtPnt.Y = lPagIni + (16.63 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 0.28 * gCen2Pix
				gfunPrintTexto("QUANTIDADE", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				
				vPrtPnt.Y = lPagIni + (16.63 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 3.2 * gCen2Pix
				gfunPrintTexto("ESPECIE", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				
				vPrtPnt.Y = lPagIni + (16.63 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 6.25 * gCen2Pix
				gfunPrintTexto("MARCA", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				
				vPrtPnt.Y = lPagIni + (16.63 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 9.3 * gCen2Pix
				gfunPrintTexto("NÚMERO", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				
				vPrtPnt.Y = lPagIni + (16.63 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 14.13 * gCen2Pix
				gfunPrintTexto("PESO BRUTO", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				
				vPrtPnt.Y = lPagIni + (16.63 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 17.56 * gCen2Pix
				gfunPrintTexto("PESO LÍQUIDO", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
			End If
			
			' The product grid top follows the boxes above it: 17.85 on a first page, 0.4 below
			' the transport box, and 8.58 on a continuation page, 0.42 below the header. The
			' bottom is fixed at 25.91, giving 8.06 units of rows on a first page and 17.33 on a
			' continuation page.
			yBottomQuadProd = 0
			If Not vFlaPagAdi Then
				yBottomQuadProd = 17.85
			Else
				yBottomQuadProd = 8.58
			End If 
			lYPrinted = lPagIni + (yBottomQuadProd * gCen2Pix)
			lXIniPrint = lXPagIni + (0.25 * gCen2Pix)
			lXFinPrint = lXPagIni + 20.1 * gCen2Pix
			e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
			
			' The column header band is 0.45 tall. The line at +0.23 starts at the ICMS rate
			' column and splits its heading into ALIQUOTAS above and ICMS/IPI below.
			lYPrinted = lPagIni + ((yBottomQuadProd + 0.45) * gCen2Pix)
			lXIniPrint = lXPagIni + (0.25 * gCen2Pix)
			lXFinPrint = lXPagIni + 20.1 * gCen2Pix
			e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
			
			lYPrinted = lPagIni + ((yBottomQuadProd + 0.23) * gCen2Pix)
			lXIniPrint = lXPagIni + mnPrtIniAIc
			lXFinPrint = lXPagIni + 20.1 * gCen2Pix
			e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
			
			lYPrinted = lPagIni + (25.91 * gCen2Pix)
			lXIniPrint = lXPagIni + (0.25 * gCen2Pix)
			lXFinPrint = lXPagIni + 20.1 * gCen2Pix
			e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
			
			lXIniPrint = lXPagIni + (0.25 * gCen2Pix)
			lYPrinted = lPagIni + (yBottomQuadProd * gCen2Pix)
			lYFinPrint = lPagIni + (25.91 * gCen2Pix)
			e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
			
			' With mnFlaPrtDadAdic = 0, the column dividers run the full grid height down to
			' 25.91. With any other value they cross only the 0.45 header band, leaving the rows
			' below undivided.
			If mnFlaPrtDadAdic = 0 Then
				lYPrinted = lPagIni + (yBottomQuadProd * gCen2Pix)
				lYFinPrint = lPagIni + (25.91 * gCen2Pix)
			Else
				lYPrinted = lPagIni + (yBottomQuadProd * gCen2Pix)
				lYFinPrint = lPagIni + ((yBottomQuadProd + 0.45) * gCen2Pix)
			End If 
			
			' Each divider shares the Y range just chosen. The COD.PROD. column needs none because
			' its left edge is the frame line at 0.25.
			lXIniPrint = lXPagIni + mnPrtIniVDe
			e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
			lXIniPrint = lXPagIni + mnPrtIniCFi
			e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
			lXIniPrint = lXPagIni + mnPrtIniCst
			e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
			lXIniPrint = lXPagIni + mnPrtIniCfo
			e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
			lXIniPrint = lXPagIni + mnPrtIniUND
			e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
			lXIniPrint = lXPagIni + mnPrtIniQtd
			e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
			lXIniPrint = lXPagIni + mnPrtIniVUn
			e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
			lXIniPrint = lXPagIni + mnPrtIniVTo
			e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
			lXIniPrint = lXPagIni + mnPrtIniBIc
			e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
			lXIniPrint = lXPagIni + mnPrtIniIcm
			e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
			lXIniPrint = lXPagIni + mnPrtIniVIP
			e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
			lXIniPrint = lXPagIni + mnPrtIniAIc
			e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
			' The IPI-rate divider keeps the lYFinPrint chosen above but starts at +0.23. It
			' therefore only separates the ICMS and IPI rates under the shared ALIQUOTAS heading.
			' The X must be set before the Y is overwritten and the line drawn.
			lXIniPrint = lXPagIni + mnPrtIniAIp
			
			lYPrinted = lPagIni + ((yBottomQuadProd + 0.23) * gCen2Pix)
			e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
			
			lXIniPrint = lXPagIni + 20.1 * gCen2Pix
			lYPrinted = lPagIni + (yBottomQuadProd * gCen2Pix)
			lYFinPrint = lPagIni + (25.91 * gCen2Pix)
			e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
			
			vPrtFon = New System.Drawing.Font("Arial",6,FontStyle.Bold)
			vPrtPnt.Y = lPagIni + ((yBottomQuadProd - 0.32) * gCen2Pix)
			vPrtPnt.X = lXPagIni + (0.28 * gCen2Pix)
			gfunPrintTexto("DADOS DOS PRODUTOS", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
			vPrtFon = New System.Drawing.Font("Arial",5,FontStyle.Regular)
			vPrtPnt.Y = lPagIni + ((yBottomQuadProd + 0.1) * gCen2Pix)
			vPrtPnt.X = lXPagIni + 0.28 * gCen2Pix
			gfunPrintTexto("COD.PROD.", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
			vPrtPnt.Y = lPagIni + ((yBottomQuadProd + 0.1) * gCen2Pix)
			vPrtPnt.X = lXPagIni + mnPrtIniVDe + (0.03 * gCen2Pix)
			gfunPrintTexto("DESCRIÇÃO DOS PRODUTOS/SERVIÇOS", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
			
			vPrtFon = New System.Drawing.Font("Arial",5,FontStyle.Bold)
			vPrtPnt.Y = lPagIni + ((yBottomQuadProd + 0.1) * gCen2Pix)
			vPrtPnt.X = lXPagIni + mnPrtIniCFi + (0.03 * gCen2Pix)
			gfunPrintTexto("NCM/SH", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
			
			vPrtFon = New System.Drawing.Font("Arial",5,FontStyle.Regular)
			vPrtPnt.Y = lPagIni + ((yBottomQuadProd + 0.1) * gCen2Pix)
			vPrtPnt.X = lXPagIni + mnPrtIniCst + (0.03 * gCen2Pix)
			gfunPrintTexto("CST", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
			vPrtFon = New System.Drawing.Font("Arial",5,FontStyle.Regular)
			vPrtPnt.Y = lPagIni + ((yBottomQuadProd + 0.1) * gCen2Pix)
			vPrtPnt.X = lXPagIni + mnPrtIniCfo + (0.03 * gCen2Pix)
			gfunPrintTexto("CFOP", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
			vPrtPnt.Y = lPagIni + ((yBottomQuadProd + 0.1) * gCen2Pix)
			vPrtPnt.X = lXPagIni + mnPrtIniUND + (0.03 * gCen2Pix)
			gfunPrintTexto("UNID", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
			
			vPrtPnt.Y = lPagIni + ((yBottomQuadProd + 0.1) * gCen2Pix)
			vPrtPnt.X = lXPagIni + mnPrtIniQtd + (0.03 * gCen2Pix)
			gfunPrintTexto("QUANT", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
			
			vPrtPnt.Y = lPagIni + ((yBottomQuadProd + 0.1) * gCen2Pix)
			vPrtPnt.X = lXPagIni + mnPrtIniVUn + (0.03 * gCen2Pix)
			gfunPrintTexto("VALOR UNIT", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
			
			vPrtPnt.Y = lPagIni + ((yBottomQuadProd + 0.1) * gCen2Pix)
			vPrtPnt.X = lXPagIni + mnPrtIniVTo + (0.03 * gCen2Pix)
			gfunPrintTexto("VALOR TOTAL", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
			
			vPrtPnt.Y = lPagIni + ((yBottomQuadProd + 0.1) * gCen2Pix)
			vPrtPnt.X = lXPagIni + mnPrtIniBIc + (0.03 * gCen2Pix)
			gfunPrintTexto("B.CALC.ICMS", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
			
			vPrtPnt.Y = lPagIni + ((yBottomQuadProd + 0.1) * gCen2Pix)
			vPrtPnt.X = lXPagIni + mnPrtIniIcm + (0.03 * gCen2Pix)
			gfunPrintTexto("VALOR ICMS", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
			
			vPrtPnt.Y = lPagIni + ((yBottomQuadProd + 0.1) * gCen2Pix)
			vPrtPnt.X = lXPagIni + mnPrtIniVIP + (0.03 * gCen2Pix)
			gfunPrintTexto("VALOR IPI", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
			
			' ALIQUOTAS sits in the top half of the header band at +0.02. ICMS and IPI sit in the
			' bottom half at +0.25, below the +0.23 split line.
			vPrtFon = New System.Drawing.Font("Arial", 5, FontStyle.Bold)
			vPrtPnt.Y = lPagIni + ((yBottomQuadProd + 0.02) * gCen2Pix)
			vPrtPnt.X = lXPagIni + mnPrtIniAIc + (0.03 * gCen2Pix)
			gfunPrintTexto("ALIQUOTAS", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
			
			vPrtPnt.Y = lPagIni + ((yBottomQuadProd + 0.25) * gCen2Pix)
			vPrtPnt.X = lXPagIni + mnPrtIniAIc + (0.03 * gCen2Pix)
			gfunPrintTexto("ICMS", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
			
			vPrtPnt.Y = lPagIni + ((yBottomQuadProd + 0.25) * gCen2Pix)
			vPrtPnt.X = lXPagIni + mnPrtIniAIp + (0.03 * gCen2Pix)
			gfunPrintTexto("IPI", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
			
			vPrtFon = New System.Drawing.Font("Arial", 5, FontStyle.Regular)
			
			' The additional-data box is drawn only on a first page. It runs from 26.33 down to
			' the printable-height edge computed from vAltPagImpresso.
			If Not vFlaPagAdi Then
				' Outside contingency, the top and bottom rules span the full width and a right
				' border is drawn. In contingency they stop at 13.17 and no right border is drawn,
				' so the area right of 13.17 has no box at all.
				If Not mnContig Then
					lYPrinted = lPagIni + (26.33 * gCen2Pix)
					lXIniPrint = lXPagIni + (0.25 * gCen2Pix)
					lXFinPrint = lXPagIni + 20.1 * gCen2Pix
					e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
					
					lYPrinted = lPagIni + (vAltPagImpresso * gCen2Pix)
					lXIniPrint = lXPagIni + (0.25 * gCen2Pix)
					lXFinPrint = lXPagIni + 20.1 * gCen2Pix
					e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
				Else
					lYPrinted = lPagIni + (26.33 * gCen2Pix)
					lXIniPrint = lXPagIni + (0.25 * gCen2Pix)
					lXFinPrint = lXPagIni + 13.17 * gCen2Pix
					e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
					
					lYPrinted = lPagIni + (vAltPagImpresso * gCen2Pix)
					lXIniPrint = lXPagIni + (0.25 * gCen2Pix)
					lXFinPrint = lXPagIni + 13.17 * gCen2Pix
					e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXFinPrint, lYPrinted)
				End If
				
				lXIniPrint = lXPagIni + (0.25 * gCen2Pix)
				lYPrinted = lPagIni + (26.33 * gCen2Pix)
				lYFinPrint = lPagIni + (vAltPagImpresso * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				' The 13.17 divider is drawn in both cases. It splits the complementary
				' information from the reserved area, or closes the narrower contingency box.
				lXIniPrint = lXPagIni + 13.17 * gCen2Pix
				lYPrinted = lPagIni + (26.33 * gCen2Pix)
				lYFinPrint = lPagIni + (vAltPagImpresso * gCen2Pix)
				e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				
				If Not mnContig Then
					lXIniPrint = lXPagIni + 20.1 * gCen2Pix
					lYPrinted = lPagIni + (26.33 * gCen2Pix)
					lYFinPrint = lPagIni + (vAltPagImpresso * gCen2Pix)
					e.Graphics.DrawLine(lPenImp, lXIniPrint, lYPrinted, lXIniPrint, lYFinPrint)
				End If
				
				vPrtFon = New System.Drawing.Font("Arial", 6, FontStyle.Bold)
				vPrtPnt.Y = lPagIni + (25.99 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 0.28 * gCen2Pix
				gfunPrintTexto("DADOS ADICIONAIS", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				
				vPrtFon = New System.Drawing.Font("Arial", 5, FontStyle.Regular)
				vPrtPnt.Y = lPagIni + (26.36 * gCen2Pix)
				vPrtPnt.X = lXPagIni + 0.28 * gCen2Pix
				gfunPrintTexto("INFORMAÇÕES COMPLEMENTARES", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				
				' The RESERVADO AO FISCO caption is printed only when the right-hand area is
				' boxed, that is, outside contingency.
				If Not mnContig Then
					vPrtFon = New System.Drawing.Font("Arial", 5, FontStyle.Regular)
					vPrtPnt.Y = lPagIni + (26.36 * gCen2Pix)
					vPrtPnt.X = lXPagIni + 13.2 * gCen2Pix
					gfunPrintTexto("RESERVADO AO FISCO", vPrtPnt, 600, vPrtFon, Brushes.Black, "L", e, False)
				End If
			End If 
		End If 
	End Sub
End Module
