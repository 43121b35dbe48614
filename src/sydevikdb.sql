-- Database schema of sydevikdb: every table and column that the library reads or writes.
CREATE TABLE SysGrupoEconomico (SeqReg int IDENTITY(1,1) PRIMARY KEY, CodGrp varchar(4), NomGrp varchar(60))
CREATE TABLE SysEmpresa (SeqReg int IDENTITY(1,1) PRIMARY KEY, CodEmp varchar(4), SeqGrp int, NomEmp varchar(60), RazSoc varchar(60),
  DocCGC varchar(14), DocIES varchar(20), EndNom varchar(60), EndNum varchar(10), EndCpl varchar(60), EndBai varchar(60), EndCid varchar(60),
  EndUFE char(2), EndCEP varchar(8), NumTelEmp varchar(14), NumFaxEmp varchar(14), EmailNFe varchar(100), SiteNFe varchar(100))
CREATE TABLE SysEstado (UF char(2), CodIBGE char(2))
CREATE TABLE SysParametro (Parametro varchar(50), Valor varchar(255), Descricao varchar(255))
CREATE TABLE SysNatOperacao (CodCfo varchar(6), NomCfo varchar(60), CST varchar(3), FlaPadrao int, FlaComp int, FlaImp int)
CREATE TABLE SysClasFiscal (CodClas char(2), CodClasExt varchar(10), AliIPI decimal(18,2), VlrMVA decimal(18,2))
CREATE TABLE SysClasEst (CodClas char(2), UF char(2), VlrMVA decimal(18,2))
CREATE TABLE StCliente (SeqReg int IDENTITY(1,1) PRIMARY KEY, CodCgcCpf varchar(14), NomCli varchar(50), RazSoc varchar(60), CodReg varchar(20),
  Suframa varchar(9), EndLog varchar(10), EndNom varchar(60), EndNum varchar(10), EndBai varchar(60), EndCid varchar(60), EndUF char(2),
  EndCEP varchar(8), EndPai varchar(60), CodPais varchar(4), NumTel varchar(14))
CREATE TABLE StClienteEnd (SeqCli int, TipEnd varchar(2), EndLog varchar(10), EndNom varchar(60), EndNum varchar(10), EndBai varchar(60),
  EndCEP varchar(8), EndCid varchar(60), EndUF char(2))
CREATE TABLE StCadPro (CodPrd char(10), CodInt varchar(20), Descricao varchar(120), UN varchar(6), Preco_Vend decimal(18,4), DtPreco_Vend datetime,
  DT_INC datetime, PesoUnit decimal(18,3), FlaInt int, ClasFis char(2), FlaNaoMov int, FlaComPreco int, SitTrib varchar(4))
CREATE TABLE StMovPedVenda (SeqReg int IDENTITY(1,1) PRIMARY KEY, SeqEmp int, CodLoj int, CodMov int)
CREATE TABLE StMovNotaVda (SeqReg int IDENTITY(1,1) PRIMARY KEY, SeqEmp int, CodLoj int, CodMov int, SeqAlt int, CodNot varchar(10),
  ChaveAcesso varchar(44), CodSerie varchar(3), cNF varchar(8), NatOperacao varchar(60), DtaEnt datetime, DtaSai datetime, HorSai varchar(8),
  TipNot char(1), FlaNFComp int, FlaModoVenda int, CodPed varchar(20), CfoOpr varchar(6), SeqVend int, SeqCli int, SeqLojDest int,
  ContxJust varchar(256), ContdhCont datetime, FlaRetira int, CodCgcCpfPEnt varchar(14), EndLogPEnt varchar(10), EndNomPEnt varchar(60),
  EndNumPEnt varchar(10), EndBaiPEnt varchar(60), EndCidPEnt varchar(60), EndUFPEnt char(2), EndCEPPEnt varchar(8),
  VlrBaseICM decimal(18,2), VlrICMS decimal(18,2), VlrBaseICMSSub decimal(18,2), VlrICMSSub decimal(18,2), VlrBruVenda decimal(18,2),
  VlrFrete decimal(18,2), VlrSeguro decimal(18,2), VlrDesc decimal(18,2), VlrIPI decimal(18,2), VlrOutros decimal(18,2), VlrTotal decimal(18,2),
  VlrISS decimal(18,2), VlrCusto decimal(18,2), VlrPerFin decimal(18,2), VlrAcrDesFin decimal(18,2), VlrServico decimal(18,2), VlrII decimal(18,2),
  VlrFatura decimal(18,2), VlrProduto decimal(18,2), VlrBaseSubCpa decimal(18,2), VlrIcmsSubCpa decimal(18,2), AliICMSCreSN decimal(18,2),
  VlrICMSCreSN decimal(18,2), AliICMSNF decimal(18,2), FlaExporta int, FreCta char(1), FreCGCCPF varchar(14), FreNom varchar(60), FreRazSoc varchar(60),
  FreIE varchar(20), FreEndNom varchar(60), FreEndMun varchar(60), FreEndUF char(2), FrePlaca varchar(8), FreUfPlaca char(2),
  FreQtd decimal(18,3), FreEsp varchar(30), FreMarca varchar(30), FreNum varchar(30), PesLiq decimal(18,3), PesBru decimal(18,3),
  ObsNota varchar(5000), ObsCorpNota varchar(1000), ObsNatCorp varchar(1000), ObsNatOpe varchar(1000), StatusNFE int, MotivoNFE varchar(255),
  vnProt varchar(15), digVal varchar(28), dhRecbto datetime, versaoXML varchar(4), DtaEdt datetime, DtaAdi datetime, CodGrpDB varchar(2),
  ImpNumDI varchar(12), ImpDtaDI datetime, ImpLocDes varchar(60), ImpUFDes char(2), ImpDtaDes datetime, ImpCodExp varchar(60),
  FlaCanc int, MotCanc varchar(255), vnProtCanc varchar(15), dhRecbtoCanc datetime, FlaImpFam int, nRec varchar(15), tMed int,
  idLote varchar(15), SeqEmpOrc int, CodLojOrc int, CodMovOrc int)
CREATE TABLE StMovNotaVdaNFe (SeqReg int PRIMARY KEY, ArqNFeAut text, ArqNFeCan text, ArqNFeGer text)
CREATE TABLE StMovNotaVdaEvento (SeqReg int IDENTITY(1,1) PRIMARY KEY, SeqRegNFe int, nSeqEvento int, tpEvento varchar(6), descEvento varchar(60),
  xCorrecao varchar(1000), xCondUso varchar(1000), dhEvento datetime, nProt varchar(15), dhRegEvento datetime, cStat varchar(3),
  xMotivo varchar(255), FlaOK int)
CREATE TABLE StMovItemVda (TipMov char(4), SeqEmp int, CodLoj int, CodMov int, CodMat char(10), CodVar varchar(3), CodMovSeq int, CodMatSeq int,
  CodSeqInc int, SeqOrdDoc int, SeqAlt int, Qtde decimal(18,4), VlrUnit decimal(18,4), VlrSemDesc decimal(18,4), VlrTabela decimal(18,4),
  VlrTotal decimal(18,2), Descricao varchar(120), UN varchar(6), ClasFis char(2), VlrDesconto decimal(18,2), VlrFrete decimal(18,2), VlrSeguro decimal(18,2),
  VlrOutro decimal(18,2), CodCfo varchar(6), FlaNaoTot int, ImpNumAdi varchar(3), ImpNumSeq varchar(3), ImpCodFab varchar(60), ImpDesDI decimal(18,2),
  SitTrib varchar(4), VlrBase decimal(18,2), PerICMS decimal(18,2), VlrICMS decimal(18,2), VlrMVA decimal(18,2), AliICMSST decimal(18,2),
  VlrBaseSubCpa decimal(18,2), VlrICMSSubCpa decimal(18,2), VlrBaseSub decimal(18,2), VlrIcmsSub decimal(18,2), AliICMSCreSN decimal(18,2),
  VlrIcmsCreSN decimal(18,2), PerIPI decimal(18,2), VlrIPI decimal(18,2), VlrFreteIPI decimal(18,2), VlrII decimal(18,2), PerDesc decimal(18,2),
  PerNeg decimal(18,2), CodTab int, FatorMult decimal(18,4), DtaAdi datetime, FlaDesLiv int, FlaServ int)
CREATE TABLE StMovNotaCST (SeqRegNot int, CodCST varchar(3), CodCFOP varchar(6))
CREATE TABLE StMovFatura (SeqNot int, SeuNum varchar(20), Data datetime, Valor decimal(18,2))
CREATE TABLE FinOprRecCobr (SeqEmp int, CodLoj int, CodRec varchar(10), CodSeq int, SeuNum varchar(20), Data datetime, Valor decimal(18,2),
  CodCli int, FlaTipo int)
GO
CREATE FUNCTION dbo.gFunPreencheZero (@Valor int, @Tamanho int) RETURNS varchar(20) AS
BEGIN
  RETURN RIGHT(REPLICATE('0', @Tamanho) + CAST(@Valor AS varchar(20)), @Tamanho)
END
GO
INSERT INTO SysEstado (UF, CodIBGE) VALUES ('RO','11'),('AC','12'),('AM','13'),('RR','14'),('PA','15'),('AP','16'),('TO','17'),
  ('MA','21'),('PI','22'),('CE','23'),('RN','24'),('PB','25'),('PE','26'),('AL','27'),('SE','28'),('BA','29'),('MG','31'),('ES','32'),
  ('RJ','33'),('SP','35'),('PR','41'),('SC','42'),('RS','43'),('MS','50'),('MT','51'),('GO','52'),('DF','53')
