' Holds program-wide state and helper routines that any caller can use without an instance. It
' provides a table of web-service endpoints keyed by environment, state code, layout version and
' service name, which gFunProcuraService searches. It also has text helpers that cut fragments out
' of raw XML strings, normalize or format text and split delimited lists, plus settings storage in
' the current user's registry. Registry reads and writes both derive their key from the current
' working directory through gFunGetPath. As a result, gFunPegaRegistro only sees what
' gFunGravaRegistro wrote when both run from the same directory with the same vSeqEmp. Every
' public field here is one shared copy for the whole program.
Option Strict Off
Option Explicit On
Imports System.Xml
Module modGL
    ''' <summary>
    ''' Win32 ANSI call that reads a value from an INI-format file. It copies the value of lpKeyName
    ''' in section lpApplicationName into lpReturnedString, or copies lpDefault when the key is
    ''' missing, and returns the number of characters copied. The caller must pass lpReturnedString
    ''' already filled to at least nSize characters, for example Space(255) with nSize 255, and then
    ''' take Left(buffer, return value), because the function writes into that buffer rather than
    ''' allocating one.
    ''' </summary>
    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' Win32 ANSI call that writes lpKeyName=lpString into section lpApplicationName of the INI
    ''' file lpFileName, creating the file, section or key as needed, and returns nonzero on
    ''' success. Passing Nothing as lpString removes the key, and passing Nothing as lpKeyName
    ''' removes the whole section. Strings pass through the ANSI code page, so characters outside it
    ''' do not survive the round trip.
    ''' </summary>
    Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer

#Region "Configuracoes"
    ''' <summary>
    ''' Public Const, so its text is copied into each assembly that references it at compile time;
    ''' changing it requires rebuilding those callers as well.
    ''' </summary>
    Public Const gAppName As String = "PCPMagic"
    '-----------------------------------------------------------------------------------------------------------------------

#End Region
    '-----------------------------------------------------------------------------------------------------------------------

#Region "Declaração de Variaveis"
    ''' <summary>
    ''' Object array with 14 slots, indices 0 through 13, because VB array bounds are inclusive;
    ''' every slot is Nothing until something assigns it.
    ''' </summary>
    Public gMesExt(13) As Object
    ''' <summary>
    ''' Endpoint table of 419 rows by 5 columns: environment code '1' or '2' (each with its own host
    ''' addresses), state or shared-service code (two-letter states plus SVRS, SVAN, SCAN and DPEC),
    ''' layout version '1.10' or '2.00', service name, and endpoint address. The bounds (418, 4)
    ''' must match the initializer's size exactly or the module will not compile, so adding or
    ''' removing a row means changing 418. Not every state has every service in every version.
    ''' gFunProcuraService takes the first matching row, so row order only matters where a
    ''' combination repeats.
    ''' </summary>
    Public gsDataService(,) As String = New String(418, 4) {{"1", "AM", "1.10", "NfeRecepcao", "https://nfe.sefaz.am.gov.br/ws/services/NfeRecepcao"},
                                                             {"1", "AM", "1.10", "NfeRetRecepcao", "https://nfe.sefaz.am.gov.br/ws/services/NfeRetRecepcao"},
                                                             {"1", "AM", "1.10", "NfeCancelamento", "https://nfe.sefaz.am.gov.br/ws/services/NfeCancelamento"},
                                                             {"1", "AM", "1.10", "NfeInutilizacao", "https://nfe.sefaz.am.gov.br/ws/services/NfeInutilizacao"},
                                                             {"1", "AM", "1.10", "NfeConsultaProtocolo", "https://nfe.sefaz.am.gov.br/ws/services/NfeConsulta"},
                                                             {"1", "AM", "1.10", "NfeStatusServico", "https://nfe.sefaz.am.gov.br/ws/services/NfeStatusServico"},
                                                             {"1", "BA", "1.10", "NfeRecepcao", "https://nfe.sefaz.ba.gov.br/webservices/nfe/NfeRecepcao.asmx"},
                                                             {"1", "BA", "1.10", "NfeRetRecepcao", "https://nfe.sefaz.ba.gov.br/webservices/nfe/NfeRetRecepcao.asmx"},
                                                             {"1", "BA", "1.10", "NfeCancelamento", "https://nfe.sefaz.ba.gov.br/webservices/nfe/NfeCancelamento.asmx"},
                                                             {"1", "BA", "1.10", "NfeInutilizacao", "https://nfe.sefaz.ba.gov.br/webservices/nfe/NfeInutilizacao.asmx"},
                                                             {"1", "BA", "1.10", "NfeConsultaProtocolo", "https://nfe.sefaz.ba.gov.br/webservices/nfe/NfeConsulta.asmx"},
                                                             {"1", "BA", "1.10", "NfeStatusServico", "https://nfe.sefaz.ba.gov.br/webservices/nfe/NfeStatusServico.asmx"},
                                                             {"1", "BA", "1.10", "NfeConsultaCadastro", "https://nfe.sefaz.ba.gov.br/webservices/nfe/NfeConsulta.asmx"},
                                                             {"1", "CE", "1.10", "NfeRecepcao", "https://nfe.sefaz.ce.gov.br/nfe/services/NfeRecepcao"},
                                                             {"1", "CE", "1.10", "NfeRetRecepcao", "https://nfe.sefaz.ce.gov.br/nfe/services/NfeRetRecepcao"},
                                                             {"1", "CE", "1.10", "NfeCancelamento", "https://nfe.sefaz.ce.gov.br/nfe/services/NfeCancelamento"},
                                                             {"1", "CE", "1.10", "NfeInutilizacao", "https://nfe.sefaz.ce.gov.br/nfe/services/NfeInutilizacao"},
                                                             {"1", "CE", "1.10", "NfeConsultaProtocolo", "https://nfe.sefaz.ce.gov.br/nfe/services/NfeConsulta"},
                                                             {"1", "CE", "1.10", "NfeStatusServico", "https://nfe.sefaz.ce.gov.br/nfe/services/NfeStatusServico"},
                                                             {"1", "CE", "1.10", "NfeConsultaCadastro", "https://nfe.sefaz.ce.gov.br/nfe/services/CadConsultaCadastro"},
                                                             {"1", "GO", "1.10", "NfeRecepcao", "https://nfe.sefaz.go.gov.br/nfe/services/NfeRecepcao"},
                                                             {"1", "GO", "1.10", "NfeRetRecepcao", "https://nfe.sefaz.go.gov.br/nfe/services/NfeRetRecepcao"},
                                                             {"1", "GO", "1.10", "NfeCancelamento", "https://nfe.sefaz.go.gov.br/nfe/services/NfeCancelamento"},
                                                             {"1", "GO", "1.10", "NfeInutilizacao", "https://nfe.sefaz.go.gov.br/nfe/services/NfeInutilizacao"},
                                                             {"1", "GO", "1.10", "NfeConsultaProtocolo", "https://nfe.sefaz.go.gov.br/nfe/services/NfeConsulta"},
                                                             {"1", "GO", "1.10", "NfeStatusServico", "https://nfe.sefaz.go.gov.br/nfe/services/NfeStatusServico"},
                                                             {"1", "GO", "1.10", "NfeConsultaCadastro", "http://nfe.sefaz.go.gov.br/nfe/services/CadConsultaCadastro"},
                                                             {"1", "MG", "1.10", "NfeRecepcao", "https://nfe.fazenda.mg.gov.br/nfe/services/NfeRecepcao"},
                                                             {"1", "MG", "1.10", "NfeRetRecepcao", "https://nfe.fazenda.mg.gov.br/nfe/services/NfeRetRecepcao"},
                                                             {"1", "MG", "1.10", "NfeCancelamento", "https://nfe.fazenda.mg.gov.br/nfe/services/NfeCancelamento"},
                                                             {"1", "MG", "1.10", "NfeInutilizacao", "https://nfe.fazenda.mg.gov.br/nfe/services/NfeInutilizacao"},
                                                             {"1", "MG", "1.10", "NfeConsultaProtocolo", "https://nfe.fazenda.mg.gov.br/nfe/services/NfeConsulta"},
                                                             {"1", "MG", "1.10", "NfeStatusServico", "https://nfe.fazenda.mg.gov.br/nfe/services/NfeStatusServico"},
                                                             {"1", "MG", "1.10", "NfeConsultaCadastro", "https://nfe.fazenda.mg.gov.br/nfe/services/CadConsultaCadastro"},
                                                             {"1", "MS", "1.10", "NfeRecepcao", "https://producao.nfe.ms.gov.br/producao/services/NfeRecepcao"},
                                                             {"1", "MS", "1.10", "NfeRetRecepcao", "https://producao.nfe.ms.gov.br/producao/services/NfeRetRecepcao"},
                                                             {"1", "MS", "1.10", "NfeCancelamento", "https://producao.nfe.ms.gov.br/producao/services/NfeCancelamento"},
                                                             {"1", "MS", "1.10", "NfeInutilizacao", "https://producao.nfe.ms.gov.br/producao/services/NfeInutilizacao"},
                                                             {"1", "MS", "1.10", "NfeConsultaProtocolo", "https://producao.nfe.ms.gov.br/producao/services/NfeConsulta"},
                                                             {"1", "MS", "1.10", "NfeStatusServico", "https://producao.nfe.ms.gov.br/producao/services/NfeStatusServico"},
                                                             {"1", "MT", "1.10", "NfeRecepcao", "https://nfe.sefaz.mt.gov.br/nfews/NfeRecepcao"},
                                                             {"1", "MT", "1.10", "NfeRetRecepcao", "https://nfe.sefaz.mt.gov.br/nfews/NfeRetRecepcao"},
                                                             {"1", "MT", "1.10", "NfeCancelamento", "https://nfe.sefaz.mt.gov.br/nfews/NfeCancelamento"},
                                                             {"1", "MT", "1.10", "NfeInutilizacao", "https://nfe.sefaz.mt.gov.br/nfews/NfeInutilizacao"},
                                                             {"1", "MT", "1.10", "NfeConsultaProtocolo", "https://nfe.sefaz.mt.gov.br/nfews/NfeConsulta"},
                                                             {"1", "MT", "1.10", "NfeStatusServico", "https://nfe.sefaz.mt.gov.br/nfews/NfeStatusServico"},
                                                             {"1", "MT", "1.10", "NfeConsultaCadastro", "https://nfe.sefaz.mt.gov.br/nfews/CadConsultaCadastro"},
                                                             {"1", "PE", "1.10", "NfeRecepcao", "https://nfe.sefaz.pe.gov.br/nfe-service/services/NfeRecepcao"},
                                                             {"1", "PE", "1.10", "NfeRetRecepcao", "https://nfe.sefaz.pe.gov.br/nfe-service/services/NfeRetRecepcao"},
                                                             {"1", "PE", "1.10", "NfeCancelamento", "https://nfe.sefaz.pe.gov.br/nfe-service/services/NfeCancelamento"},
                                                             {"1", "PE", "1.10", "NfeInutilizacao", "https://nfe.sefaz.pe.gov.br/nfe-service/services/NfeInutilizacao"},
                                                             {"1", "PE", "1.10", "NfeConsultaProtocolo", "https://nfe.sefaz.pe.gov.br/nfe-service/services/NfeConsulta"},
                                                             {"1", "PE", "1.10", "NfeStatusServico", "https://nfe.sefaz.pe.gov.br/nfe-service/services/NfeStatusServico"},
                                                             {"1", "PE", "1.10", "NfeConsultaCadastro", "https://nfe.sefaz.pe.gov.br/nfe-service/services/CadConsultaCadastro"},
                                                             {"1", "PR", "1.10", "NfeRecepcao", "https://nfe.fazenda.pr.gov.br/NFENWebServices/services/nfeRecepcao"},
                                                             {"1", "PR", "1.10", "NfeRetRecepcao", "https://nfe.fazenda.pr.gov.br/NFENWebServices/services/nfeRetRecepcao"},
                                                             {"1", "PR", "1.10", "NfeCancelamento", "https://nfe.fazenda.pr.gov.br/NFENWebServices/services/nfeCancelamentoNF"},
                                                             {"1", "PR", "1.10", "NfeInutilizacao", "https://nfe.fazenda.pr.gov.br/NFENWebServices/services/nfeInutilizacaoNF"},
                                                             {"1", "PR", "1.10", "NfeConsultaProtocolo", "https://nfe.fazenda.pr.gov.br/NFENWebServices/services/nfeConsultaNF"},
                                                             {"1", "PR", "1.10", "NfeStatusServico", "https://nfe.fazenda.pr.gov.br/NFENWebServices/services/nfeStatusServicoNF"},
                                                             {"1", "RS", "1.10", "NfeRecepcao", "https://nfe.sefaz.rs.gov.br/ws/nferecepcao/NfeRecepcao.asmx"},
                                                             {"1", "RS", "1.10", "NfeRetRecepcao", "https://nfe.sefaz.rs.gov.br/ws/nferetrecepcao/NfeRetRecepcao.asmx"},
                                                             {"1", "RS", "1.10", "NfeCancelamento", "https://nfe.sefaz.rs.gov.br/ws/nfecancelamento/NfeCancelamento.asmx"},
                                                             {"1", "RS", "1.10", "NfeInutilizacao", "https://nfe.sefaz.rs.gov.br/ws/nfeinutilizacao/NfeInutilizacao.asmx"},
                                                             {"1", "RS", "1.10", "NfeConsultaProtocolo", "https://nfe.sefaz.rs.gov.br/ws/nfeconsulta/NfeConsulta.asmx"},
                                                             {"1", "RS", "1.10", "NfeStatusServico", "https://nfe.sefaz.rs.gov.br/ws/nfestatusservico/NfeStatusServico.asmx"},
                                                             {"1", "RS", "1.10", "NfeConsultaCadastro", "https://sef.sefaz.rs.gov.br/ws/CadConsultaCadastro/CadConsultaCadastro.asmx"},
                                                             {"1", "RN", "1.10", "NfeRecepcao", "https://www.sefazvirtual.fazenda.gov.br/NfeRecepcao/NfeRecepcao.asmx"},
                                                             {"1", "RN", "1.10", "NfeRetRecepcao", "https://www.sefazvirtual.fazenda.gov.br/NFeRetRecepcao/NFeRetRecepcao.asmx"},
                                                             {"1", "RN", "1.10", "NfeCancelamento", "https://www.sefazvirtual.fazenda.gov.br/NFeCancelamento/NFeCancelamento.asmx"},
                                                             {"1", "RN", "1.10", "NfeInutilizacao", "https://www.sefazvirtual.fazenda.gov.br/NFeInutilizacao/NFeInutilizacao.asmx"},
                                                             {"1", "RN", "1.10", "NfeConsultaProtocolo", "https://www.sefazvirtual.fazenda.gov.br/nfeconsulta/nfeconsulta.asmx"},
                                                             {"1", "RN", "1.10", "NfeStatusServico", "https://www.sefazvirtual.fazenda.gov.br/NFeStatusServico/NFeStatusServico.asmx"},
                                                             {"1", "SP", "1.10", "NfeRecepcao", "https://nfe.fazenda.sp.gov.br/nfeweb/services/nferecepcao.asmx"},
                                                             {"1", "SP", "1.10", "NfeRetRecepcao", "https://nfe.fazenda.sp.gov.br/nfeweb/services/nferetrecepcao.asmx"},
                                                             {"1", "SP", "1.10", "NfeCancelamento", "https://nfe.fazenda.sp.gov.br/nfeweb/services/nfecancelamento.asmx"},
                                                             {"1", "SP", "1.10", "NfeInutilizacao", "https://nfe.fazenda.sp.gov.br/nfeweb/services/nfeinutilizacao.asmx"},
                                                             {"1", "SP", "1.10", "NfeConsultaProtocolo", "https://nfe.fazenda.sp.gov.br/nfeweb/services/nfeconsulta.asmx"},
                                                             {"1", "SP", "1.10", "NfeStatusServico", "https://nfe.fazenda.sp.gov.br/nfeweb/services/nfestatusservico.asmx"},
                                                             {"1", "SP", "1.10", "NfeConsultaCadastro", "https://nfe.fazenda.sp.gov.br/nfeweb/services/cadconsultacadastro.asmx"},
                                                             {"1", "SVRS", "1.10", "NfeRecepcao", "https://nfe.sefazvirtual.rs.gov.br/ws/nferecepcao/NfeRecepcao.asmx"},
                                                             {"1", "SVRS", "1.10", "NfeRetRecepcao", "https://nfe.sefazvirtual.rs.gov.br/ws/nferetrecepcao/NfeRetRecepcao.asmx"},
                                                             {"1", "SVRS", "1.10", "NfeCancelamento", "https://nfe.sefazvirtual.rs.gov.br/ws/nfecancelamento/NfeCancelamento.asmx"},
                                                             {"1", "SVRS", "1.10", "NfeInutilizacao", "https://nfe.sefazvirtual.rs.gov.br/ws/nfeinutilizacao/NfeInutilizacao.asmx"},
                                                             {"1", "SVRS", "1.10", "NfeConsultaProtocolo", "https://nfe.sefazvirtual.rs.gov.br/ws/nfeconsulta/NfeConsulta.asmx"},
                                                             {"1", "SVRS", "1.10", "NfeStatusServico", "https://nfe.sefazvirtual.rs.gov.br/ws/nfestatusservico/NfeStatusServico.asmx"},
                                                             {"1", "SVAN", "1.10", "NfeRecepcao", "https://www.sefazvirtual.fazenda.gov.br/NfeRecepcao/NfeRecepcao.asmx"},
                                                             {"1", "SVAN", "1.10", "NfeRetRecepcao", "https://www.sefazvirtual.fazenda.gov.br/NFeRetRecepcao/NFeRetRecepcao.asmx"},
                                                             {"1", "SVAN", "1.10", "NfeCancelamento", "https://www.sefazvirtual.fazenda.gov.br/NFeCancelamento/NFeCancelamento.asmx"},
                                                             {"1", "SVAN", "1.10", "NfeInutilizacao", "https://www.sefazvirtual.fazenda.gov.br/NFeInutilizacao/NFeInutilizacao.asmx"},
                                                             {"1", "SVAN", "1.10", "NfeConsultaProtocolo", "https://www.sefazvirtual.fazenda.gov.br/nfeconsulta/nfeconsulta.asmx"},
                                                             {"1", "SVAN", "1.10", "NfeStatusServico", "https://www.sefazvirtual.fazenda.gov.br/NFeStatusServico/NFeStatusServico.asmx"},
                                                             {"1", "SCAN", "1.10", "NfeRecepcao", "https://www.scan.fazenda.gov.br/NfeRecepcao/NfeRecepcao.asmx"},
                                                             {"1", "SCAN", "1.10", "NfeRetRecepcao", "https://www.scan.fazenda.gov.br/NfeRetRecepcao/NfeRetRecepcao.asmx"},
                                                             {"1", "SCAN", "1.10", "NfeCancelamento", "https://www.scan.fazenda.gov.br/NfeCancelamento/NfeCancelamento.asmx"},
                                                             {"1", "SCAN", "1.10", "NfeInutilizacao", "https://www.scan.fazenda.gov.br/NfeInutilizacao/NfeInutilizacao.asmx"},
                                                             {"1", "SCAN", "1.10", "NfeConsultaProtocolo", "https://www.scan.fazenda.gov.br/NfeConsulta/NfeConsulta.asmx"},
                                                             {"1", "SCAN", "1.10", "NfeStatusServico", "https://www.scan.fazenda.gov.br/NfeStatusServico/NfeStatusServico.asmx"},
                                                             {"1", "DPEC", "1.10", "RecepcaoDPEC", "https://www.nfe.fazenda.gov.br/SCERecepcaoRFB/SCERecepcaoRFB.asmx"},
                                                             {"1", "DPEC", "1.10", "ConsultaDPEC", "https://www.nfe.fazenda.gov.br/SCEConsultaRFB/SCEConsultaRFB.asmx"},
                                                             {"2", "AM", "1.10", "NfeRecepcao", "https://homnfe.sefaz.am.gov.br/ws/services/NfeRecepcao"},
                                                             {"2", "AM", "1.10", "NfeRetRecepcao", "https://homnfe.sefaz.am.gov.br/ws/services/NfeRetRecepcao"},
                                                             {"2", "AM", "1.10", "NfeCancelamento", "https://homnfe.sefaz.am.gov.br/ws/services/NfeCancelamento"},
                                                             {"2", "AM", "1.10", "NfeInutilizacao", "https://homnfe.sefaz.am.gov.br/ws/services/NfeInutilizacao"},
                                                             {"2", "AM", "1.10", "NfeConsultaProtocolo", "https://homnfe.sefaz.am.gov.br/ws/services/NfeConsulta"},
                                                             {"2", "AM", "1.10", "NfeStatusServico", "https://homnfe.sefaz.am.gov.br/ws/services/NfeStatusServico"},
                                                             {"2", "BA", "1.10", "NfeRecepcao", "https://hnfe.sefaz.ba.gov.br/webservices/nfe/NfeRecepcao.asmx"},
                                                             {"2", "BA", "1.10", "NfeRetRecepcao", "https://hnfe.sefaz.ba.gov.br/webservices/nfe/NfeRetRecepcao.asmx"},
                                                             {"2", "BA", "1.10", "NfeCancelamento", "https://hnfe.sefaz.ba.gov.br/webservices/nfe/NfeCancelamento.asmx"},
                                                             {"2", "BA", "1.10", "NfeInutilizacao", "https://hnfe.sefaz.ba.gov.br/webservices/nfe/NfeInutilizacao.asmx"},
                                                             {"2", "BA", "1.10", "NfeConsultaProtocolo", "https://hnfe.sefaz.ba.gov.br/webservices/nfe/NfeConsulta.asmx"},
                                                             {"2", "BA", "1.10", "NfeStatusServico", "https://hnfe.sefaz.ba.gov.br/webservices/nfe/NfeStatusServico.asmx"},
                                                             {"2", "CE", "1.10", "NfeRecepcao", "https://nfeh.sefaz.ce.gov.br/nfe/services/NfeRecepcao"},
                                                             {"2", "CE", "1.10", "NfeRetRecepcao", "https://nfeh.sefaz.ce.gov.br/nfe/services/NfeRetRecepcao"},
                                                             {"2", "CE", "1.10", "NfeCancelamento", "https://nfeh.sefaz.ce.gov.br/nfe/services/NfeCancelamento"},
                                                             {"2", "CE", "1.10", "NfeInutilizacao", "https://nfeh.sefaz.ce.gov.br/nfe/services/NfeInutilizacao"},
                                                             {"2", "CE", "1.10", "NfeConsultaProtocolo", "https://nfeh.sefaz.ce.gov.br/nfe/services/NfeConsulta"},
                                                             {"2", "CE", "1.10", "NfeStatusServico", "https://nfeh.sefaz.ce.gov.br/nfe/services/NfeStatusServico"},
                                                             {"2", "CE", "1.10", "NfeConsultaCadastro", "https://nfeh.sefaz.ce.gov.br/nfe/services/CadConsultaCadastro"},
                                                             {"2", "DF", "1.10", "NfeRecepcao", "https://homolog.nfe.fazenda.df.gov.br/nfe/ServiceRecepcao.asmx"},
                                                             {"2", "DF", "1.10", "NfeRetRecepcao", "https://homolog.nfe.fazenda.df.gov.br/nfe/ServiceRetRecepcao.asmx"},
                                                             {"2", "DF", "1.10", "NfeCancelamento", "https://homolog.nfe.fazenda.df.gov.br/nfe/ServiceCancelamento.asmx"},
                                                             {"2", "DF", "1.10", "NfeInutilizacao", "https://homolog.nfe.fazenda.df.gov.br/nfe/ServiceInutilizacao.asmx"},
                                                             {"2", "DF", "1.10", "NfeConsultaProtocolo", "https://homolog.nfe.fazenda.df.gov.br/nfe/ServiceConsulta.asmx"},
                                                             {"2", "DF", "1.10", "NfeStatusServico", "https://homolog.nfe.fazenda.df.gov.br/nfe/ServiceStatus.asmx"},
                                                             {"2", "DF", "1.10", "NfeConsultaCadastro", "https://homolog.nfe.fazenda.df.gov.br/nfe/ServiceConsultaCadastro.asmx"},
                                                             {"2", "GO", "1.10", "NfeRecepcao", "https://homolog.sefaz.go.gov.br/nfe/services/NfeRecepcao"},
                                                             {"2", "GO", "1.10", "NfeRetRecepcao", "https://homolog.sefaz.go.gov.br/nfe/services/NfeRetRecepcao"},
                                                             {"2", "GO", "1.10", "NfeCancelamento", "https://homolog.sefaz.go.gov.br/nfe/services/NfeCancelamento"},
                                                             {"2", "GO", "1.10", "NfeInutilizacao", "https://homolog.sefaz.go.gov.br/nfe/services/NfeInutilizacao"},
                                                             {"2", "GO", "1.10", "NfeConsultaProtocolo", "https://homolog.sefaz.go.gov.br/nfe/services/NfeConsulta"},
                                                             {"2", "GO", "1.10", "NfeStatusServico", "https://homolog.sefaz.go.gov.br/nfe/services/NfeStatusServico"},
                                                             {"2", "GO", "1.10", "NfeConsultaCadastro", "http://homolog.sefaz.go.gov.br/nfe/services/CadConsultaCadastro"},
                                                             {"2", "MT", "1.10", "NfeRecepcao", "https://homologacao.sefaz.mt.gov.br/nfews/NfeRecepcao"},
                                                             {"2", "MT", "1.10", "NfeRetRecepcao", "https://homologacao.sefaz.mt.gov.br/nfews/NfeRetRecepcao"},
                                                             {"2", "MT", "1.10", "NfeCancelamento", "https://homologacao.sefaz.mt.gov.br/nfews/NfeCancelamento"},
                                                             {"2", "MT", "1.10", "NfeInutilizacao", "https://homologacao.sefaz.mt.gov.br/nfews/NfeInutilizacao"},
                                                             {"2", "MT", "1.10", "NfeConsultaProtocolo", "https://homologacao.sefaz.mt.gov.br/nfews/NfeConsulta"},
                                                             {"2", "MT", "1.10", "NfeStatusServico", "https://homologacao.sefaz.mt.gov.br/nfews/NfeStatusServico"},
                                                             {"2", "MT", "1.10", "NfeConsultaCadastro", "https://homologacao.sefaz.mt.gov.br/nfews/CadConsultaCadastro"},
                                                             {"2", "MS", "1.10", "NfeRecepcao", "https://homologacao.nfe.ms.gov.br/homologacao/services/NfeRecepcao"},
                                                             {"2", "MS", "1.10", "NfeRetRecepcao", "https://homologacao.nfe.ms.gov.br/homologacao/services/NfeRetRecepcao"},
                                                             {"2", "MS", "1.10", "NfeCancelamento", "https://homologacao.nfe.ms.gov.br/homologacao/services/NfeCancelamento"},
                                                             {"2", "MS", "1.10", "NfeInutilizacao", "https://homologacao.nfe.ms.gov.br/homologacao/services/NfeInutilizacao"},
                                                             {"2", "MS", "1.10", "NfeConsultaProtocolo", "https://homologacao.nfe.ms.gov.br/homologacao/services/NfeConsulta"},
                                                             {"2", "MS", "1.10", "NfeStatusServico", "https://homologacao.nfe.ms.gov.br/homologacao/services/NfeStatusServico"},
                                                             {"2", "MG", "1.10", "NfeRecepcao", "https://hnfe.fazenda.mg.gov.br/nfe/services/NfeRecepcao"},
                                                             {"2", "MG", "1.10", "NfeRetRecepcao", "https://hnfe.fazenda.mg.gov.br/nfe/services/NfeRetRecepcao"},
                                                             {"2", "MG", "1.10", "NfeCancelamento", "https://hnfe.fazenda.mg.gov.br/nfe/services/NfeCancelamento"},
                                                             {"2", "MG", "1.10", "NfeInutilizacao", "https://hnfe.fazenda.mg.gov.br/nfe/services/NfeInutilizacao"},
                                                             {"2", "MG", "1.10", "NfeConsultaProtocolo", "https://hnfe.fazenda.mg.gov.br/nfe/services/NfeConsulta"},
                                                             {"2", "MG", "1.10", "NfeStatusServico", "https://hnfe.fazenda.mg.gov.br/nfe/services/NfeStatusServico"},
                                                             {"2", "MG", "1.10", "NfeConsultaCadastro", "https://hnfe.fazenda.mg.gov.br/nfe/services/CadConsultaCadastro"},
                                                             {"2", "PR", "1.10", "NfeRecepcao", "https://homologacao.nfe.fazenda.pr.gov.br/NFENWebServices/services/nfeRecepcao"},
                                                             {"2", "PR", "1.10", "NfeRetRecepcao", "https://homologacao.nfe.fazenda.pr.gov.br/NFENWebServices/services/nfeRetRecepcao"},
                                                             {"2", "PR", "1.10", "NfeCancelamento", "https://homologacao.nfe.fazenda.pr.gov.br/NFENWebServices/services/nfeCancelamentoNF"},
                                                             {"2", "PR", "1.10", "NfeInutilizacao", "https://homologacao.nfe.fazenda.pr.gov.br/NFENWebServices/services/nfeInutilizacaoNF"},
                                                             {"2", "PR", "1.10", "NfeConsultaProtocolo", "https://homologacao.nfe.fazenda.pr.gov.br/NFENWebServices/services/nfeConsultaNF"},
                                                             {"2", "PR", "1.10", "NfeStatusServico", "https://homologacao.nfe.fazenda.pr.gov.br/NFENWebServices/services/nfeStatusServicoNF"},
                                                             {"2", "PE", "1.10", "NfeRecepcao", "https://nfehomolog.sefaz.pe.gov.br/nfe-service/services/NfeRecepcao"},
                                                             {"2", "PE", "1.10", "NfeRetRecepcao", "https://nfehomolog.sefaz.pe.gov.br/nfe-service/services/NfeRetRecepcao"},
                                                             {"2", "PE", "1.10", "NfeCancelamento", "https://nfehomolog.sefaz.pe.gov.br/nfe-service/services/NfeCancelamento"},
                                                             {"2", "PE", "1.10", "NfeInutilizacao", "https://nfehomolog.sefaz.pe.gov.br/nfe-service/services/NfeInutilizacao"},
                                                             {"2", "PE", "1.10", "NfeConsultaProtocolo", "https://nfehomolog.sefaz.pe.gov.br/nfe-service/services/NfeConsulta"},
                                                             {"2", "PE", "1.10", "NfeStatusServico", "https://nfehomolog.sefaz.pe.gov.br/nfe-service/services/NfeStatusServico"},
                                                             {"2", "PE", "1.10", "NfeConsultaCadastro", "https://nfehomolog.sefaz.pe.gov.br/nfe-service/services/CadConsultaCadastro"},
                                                             {"2", "RS", "1.10", "NfeRecepcao", "https://homologacao.nfe.sefaz.rs.gov.br/ws/nferecepcao/NfeRecepcao.asmx"},
                                                             {"2", "RS", "1.10", "NfeRetRecepcao", "https://homologacao.nfe.sefaz.rs.gov.br/ws/nferetrecepcao/NfeRetRecepcao.asmx"},
                                                             {"2", "RS", "1.10", "NfeCancelamento", "https://homologacao.nfe.sefaz.rs.gov.br/ws/nfecancelamento/NfeCancelamento.asmx"},
                                                             {"2", "RS", "1.10", "NfeInutilizacao", "https://homologacao.nfe.sefaz.rs.gov.br/ws/nfeinutilizacao/NfeInutilizacao.asmx"},
                                                             {"2", "RS", "1.10", "NfeConsultaProtocolo", "https://homologacao.nfe.sefaz.rs.gov.br/ws/nfeconsulta/NfeConsulta.asmx"},
                                                             {"2", "RS", "1.10", "NfeStatusServico", "https://homologacao.nfe.sefaz.rs.gov.br/ws/nfestatusservico/NfeStatusServico.asmx"},
                                                             {"2", "RO", "1.10", "NfeCancelamento", "https://ws.nfe.sefin.ro.gov.br/ws/NfeCancelamento"},
                                                             {"2", "RO", "1.10", "NfeConsultaProtocolo", "https://ws.nfe.sefin.ro.gov.br/ws/NfeConsulta"},
                                                             {"2", "RO", "1.10", "NfeStatusServico", "https://ws.nfe.sefin.ro.gov.br/ws/NfeStatusServico"},
                                                             {"2", "RO", "1.10", "NfeConsultaCadastro", "https://ws.nfe.sefin.ro.gov.br/ws/CadConsultaCadastro"},
                                                             {"2", "SP", "1.10", "NfeRecepcao", "https://homologacao.nfe.fazenda.sp.gov.br/nfeweb/services/nferecepcao.asmx"},
                                                             {"2", "SP", "1.10", "NfeRetRecepcao", "https://homologacao.nfe.fazenda.sp.gov.br/nfeweb/services/nferetrecepcao.asmx"},
                                                             {"2", "SP", "1.10", "NfeCancelamento", "https://homologacao.nfe.fazenda.sp.gov.br/nfeweb/services/nfecancelamento.asmx"},
                                                             {"2", "SP", "1.10", "NfeInutilizacao", "https://homologacao.nfe.fazenda.sp.gov.br/nfeweb/services/nfeinutilizacao.asmx"},
                                                             {"2", "SP", "1.10", "NfeConsultaProtocolo", "https://homologacao.nfe.fazenda.sp.gov.br/nfeweb/services/nfeconsulta.asmx"},
                                                             {"2", "SP", "1.10", "NfeStatusServico", "https://homologacao.nfe.fazenda.sp.gov.br/nfeweb/services/nfestatusservico.asmx"},
                                                             {"2", "SP", "1.10", "NfeConsultaCadastro", "https://homologacao.nfe.fazenda.sp.gov.br/nfeWEB/services/cadconsultacadastro.asmx"},
                                                             {"2", "SVRS", "1.10", "NfeRecepcao", "https://homologacao.nfe.sefazvirtual.rs.gov.br/ws/nferecepcao/NfeRecepcao.asmx"},
                                                             {"2", "SVRS", "1.10", "NfeRetRecepcao", "https://homologacao.nfe.sefazvirtual.rs.gov.br/ws/nferetrecepcao/NfeRetRecepcao.asmx"},
                                                             {"2", "SVRS", "1.10", "NfeCancelamento", "https://homologacao.nfe.sefazvirtual.rs.gov.br/ws/nfecancelamento/NfeCancelamento.asmx"},
                                                             {"2", "SVRS", "1.10", "NfeInutilizacao", "https://homologacao.nfe.sefazvirtual.rs.gov.br/ws/nfeinutilizacao/NfeInutilizacao.asmx"},
                                                             {"2", "SVRS", "1.10", "NfeConsultaProtocolo", "https://homologacao.nfe.sefazvirtual.rs.gov.br/ws/nfeconsulta/NfeConsulta.asmx"},
                                                             {"2", "SVRS", "1.10", "NfeStatusServico", "https://homologacao.nfe.sefazvirtual.rs.gov.br/ws/nfestatusservico/NfeStatusServico.asmx"},
                                                             {"2", "SVAN", "1.10", "NfeRecepcao", "https://hom.nfe.fazenda.gov.br/NfeRecepcao/NfeRecepcao.asmx"},
                                                             {"2", "SVAN", "1.10", "NfeRetRecepcao", "https://hom.nfe.fazenda.gov.br/NFeRetRecepcao/NFeRetRecepcao.asmx"},
                                                             {"2", "SVAN", "1.10", "NfeCancelamento", "https://hom.nfe.fazenda.gov.br/NFeCancelamento/NFeCancelamento.asmx"},
                                                             {"2", "SVAN", "1.10", "NfeInutilizacao", "https://hom.nfe.fazenda.gov.br/NFeInutilizacao/NFeInutilizacao.asmx"},
                                                             {"2", "SVAN", "1.10", "NfeConsultaProtocolo", "https://hom.nfe.fazenda.gov.br/nfeconsulta/nfeconsulta.asmx"},
                                                             {"2", "SVAN", "1.10", "NfeStatusServico", "https://hom.nfe.fazenda.gov.br/NFeStatusServico/NFeStatusServico.asmx"},
                                                             {"2", "SCAN", "1.10", "NfeRecepcao", "https://hom.nfe.fazenda.gov.br/SCAN/NfeRecepcao/NfeRecepcao.asmx"},
                                                             {"2", "SCAN", "1.10", "NfeRetRecepcao", "https://hom.nfe.fazenda.gov.br/SCAN/NfeRetRecepcao/NfeRetRecepcao.asmx"},
                                                             {"2", "SCAN", "1.10", "NfeCancelamento", "https://hom.nfe.fazenda.gov.br/SCAN/NfeCancelamento/NfeCancelamento.asmx"},
                                                             {"2", "SCAN", "1.10", "NfeInutilizacao", "https://hom.nfe.fazenda.gov.br/SCAN/NfeInutilizacao/NfeInutilizacao.asmx"},
                                                             {"2", "SCAN", "1.10", "NfeConsultaProtocolo", "https://hom.nfe.fazenda.gov.br/SCAN/NfeConsulta/NfeConsulta.asmx"},
                                                             {"2", "SCAN", "1.10", "NfeStatusServico", "https://hom.nfe.fazenda.gov.br/SCAN/NfeStatusServico/NfeStatusServico.asmx"},
                                                             {"2", "DPEC", "1.10", "RecepcaoDPEC", "https://hom.nfe.fazenda.gov.br/SCERecepcaoRFB/SCERecepcaoRFB.asmx"},
                                                             {"2", "DPEC", "1.10", "ConsultaDPEC", "https://hom.nfe.fazenda.gov.br/SCEConsultaRFB/SCEConsultaRFB.asmx"},
                                                             {"1", "AM", "2.00", "NfeRecepcao", "https://nfe.sefaz.am.gov.br/services2/services/NfeRecepcao2"},
                                                             {"1", "AM", "2.00", "NfeRetRecepcao", "https://nfe.sefaz.am.gov.br/services2/services/NfeRetRecepcao2"},
                                                             {"1", "AM", "2.00", "NfeCancelamento", "https://nfe.sefaz.am.gov.br/services2/services/NfeCancelamento2"},
                                                             {"1", "AM", "2.00", "NfeInutilizacao", "https://nfe.sefaz.am.gov.br/services2/services/NfeInutilizacao2"},
                                                             {"1", "AM", "2.00", "NfeConsultaProtocolo", "https://nfe.sefaz.am.gov.br/services2/services/NfeConsulta2"},
                                                             {"1", "AM", "2.00", "NfeStatusServico", "https://nfe.sefaz.am.gov.br/services2/services/NfeStatusServico2"},
                                                             {"1", "AM", "2.00", "NfeConsultaCadastro", "https://nfe.sefaz.am.gov.br/services2/services/cadconsultacadastro2"},
                                                             {"1", "AM", "2.00", "RecepcaoEvento", "https://nfe.sefaz.am.gov.br/services2/services/RecepcaoEvento"},
                                                             {"1", "BA", "2.00", "NfeRecepcao", "https://nfe.sefaz.ba.gov.br/webservices/nfenw/NfeRecepcao2.asmx"},
                                                             {"1", "BA", "2.00", "NfeRetRecepcao", "https://nfe.sefaz.ba.gov.br/webservices/nfenw/NfeRetRecepcao2.asmx"},
                                                             {"1", "BA", "2.00", "NfeCancelamento", "https://nfe.sefaz.ba.gov.br/webservices/nfenw/NfeCancelamento2.asmx"},
                                                             {"1", "BA", "2.00", "NfeInutilizacao", "https://nfe.sefaz.ba.gov.br/webservices/nfenw/NfeInutilizacao2.asmx"},
                                                             {"1", "BA", "2.00", "NfeConsultaProtocolo", "https://nfe.sefaz.ba.gov.br/webservices/nfenw/NfeConsulta2.asmx"},
                                                             {"1", "BA", "2.00", "NfeStatusServico", "https://nfe.sefaz.ba.gov.br/webservices/nfenw/NfeStatusServico2.asmx"},
                                                             {"1", "BA", "2.00", "NfeConsultaCadastro", "https://nfe.sefaz.ba.gov.br/webservices/nfenw/CadConsultaCadastro2.asmx"},
                                                             {"1", "BA", "2.00", "RecepcaoEvento", "https://nfe.sefaz.ba.gov.br/webservices/sre/RecepcaoEvento.asmx"},
                                                             {"1", "CE", "2.00", "NfeRecepcao", "https://nfe.sefaz.ce.gov.br/nfe2/services/NfeRecepcao2"},
                                                             {"1", "CE", "2.00", "NfeRetRecepcao", "https://nfe.sefaz.ce.gov.br/nfe2/services/NfeRetRecepcao2"},
                                                             {"1", "CE", "2.00", "NfeCancelamento", "https://nfe.sefaz.ce.gov.br/nfe2/services/NfeCancelamento2"},
                                                             {"1", "CE", "2.00", "NfeInutilizacao", "https://nfe.sefaz.ce.gov.br/nfe2/services/NfeInutilizacao2"},
                                                             {"1", "CE", "2.00", "NfeConsultaProtocolo", "https://nfe.sefaz.ce.gov.br/nfe2/services/NfeConsulta2"},
                                                             {"1", "CE", "2.00", "NfeStatusServico", "https://nfe.sefaz.ce.gov.br/nfe2/services/NfeStatusServico2"},
                                                             {"1", "CE", "2.00", "NfeConsultaCadastro", "https://nfe.sefaz.ce.gov.br/nfe2/services/CadConsultaCadastro2"},
                                                             {"1", "CE", "2.00", "RecepcaoEvento", "https://nfe.sefaz.ce.gov.br/nfe2/services/RecepcaoEvento"},
                                                             {"1", "GO", "2.00", "NfeRecepcao", "https://nfe.sefaz.go.gov.br/nfe/services/v2/NfeRecepcao2?wsdl"},
                                                             {"1", "GO", "2.00", "NfeRetRecepcao", "https://nfe.sefaz.go.gov.br/nfe/services/v2/NfeRetRecepcao2?wsdl"},
                                                             {"1", "GO", "2.00", "NfeCancelamento", "https://nfe.sefaz.go.gov.br/nfe/services/v2/NfeCancelamento2?wsdl"},
                                                             {"1", "GO", "2.00", "NfeInutilizacao", "https://nfe.sefaz.go.gov.br/nfe/services/v2/NfeInutilizacao2?wsdl"},
                                                             {"1", "GO", "2.00", "NfeConsultaProtocolo", "https://nfe.sefaz.go.gov.br/nfe/services/v2/NfeConsulta2?wsdl"},
                                                             {"1", "GO", "2.00", "NfeStatusServico", "https://nfe.sefaz.go.gov.br/nfe/services/v2/NfeStatusServico2?wsdl"},
                                                             {"1", "GO", "2.00", "NfeConsultaCadastro", "https://nfe.sefaz.go.gov.br/nfe/services/v2/CadConsultaCadastro2?wsdl"},
                                                             {"1", "GO", "2.00", "RecepcaoEvento", "https://nfe.sefaz.go.gov.br/nfe/services/v2/NfeRecepcaoEvento?wsdl"},
                                                             {"1", "MG", "2.00", "NfeRecepcao", "https://nfe.fazenda.mg.gov.br/nfe2/services/NfeRecepcao2"},
                                                             {"1", "MG", "2.00", "NfeRetRecepcao", "https://nfe.fazenda.mg.gov.br/nfe2/services/NfeRetRecepcao2"},
                                                             {"1", "MG", "2.00", "NfeCancelamento", "https://nfe.fazenda.mg.gov.br/nfe2/services/NfeCancelamento2"},
                                                             {"1", "MG", "2.00", "NfeInutilizacao", "https://nfe.fazenda.mg.gov.br/nfe2/services/NfeInutilizacao2"},
                                                             {"1", "MG", "2.00", "NfeConsultaProtocolo", "https://nfe.fazenda.mg.gov.br/nfe2/services/NfeConsulta2"},
                                                             {"1", "MG", "2.00", "NfeStatusServico", "https://nfe.fazenda.mg.gov.br/nfe2/services/NfeStatus2"},
                                                             {"1", "MG", "2.00", "NfeConsultaCadastro", "https://nfe.fazenda.mg.gov.br/nfe2/services/cadconsultacadastro2"},
                                                             {"1", "MG", "2.00", "RecepcaoEvento", "https://nfe.fazenda.mg.gov.br/nfe2/services/RecepcaoEvento"},
                                                             {"1", "MS", "2.00", "NfeRecepcao", "https://nfe.fazenda.ms.gov.br/producao/services2/NfeRecepcao2"},
                                                             {"1", "MS", "2.00", "NfeRetRecepcao", "https://nfe.fazenda.ms.gov.br/producao/services2/NfeRetRecepcao2"},
                                                             {"1", "MS", "2.00", "NfeCancelamento", "https://nfe.fazenda.ms.gov.br/producao/services2/NfeCancelamento2"},
                                                             {"1", "MS", "2.00", "NfeInutilizacao", "https://nfe.fazenda.ms.gov.br/producao/services2/NfeInutilizacao2"},
                                                             {"1", "MS", "2.00", "NfeConsultaProtocolo", "https://nfe.fazenda.ms.gov.br/producao/services2/NfeConsulta2"},
                                                             {"1", "MS", "2.00", "NfeStatusServico", "https://nfe.fazenda.ms.gov.br/producao/services2/NfeStatusServico2"},
                                                             {"1", "MS", "2.00", "NfeConsultaCadastro", "https://nfe.fazenda.ms.gov.br/producao/services2/CadConsultaCadastro2"},
                                                             {"1", "MS", "2.00", "RecepcaoEvento", "https://nfe.fazenda.ms.gov.br/producao/services2/RecepcaoEvento"},
                                                             {"1", "MT", "2.00", "NfeRecepcao", "https://nfe.sefaz.mt.gov.br/nfews/v2/services/NfeRecepcao2"},
                                                             {"1", "MT", "2.00", "NfeRetRecepcao", "https://nfe.sefaz.mt.gov.br/nfews/v2/services/NfeRetRecepcao2"},
                                                             {"1", "MT", "2.00", "NfeCancelamento", "https://nfe.sefaz.mt.gov.br/nfews/v2/services/NfeCancelamento2"},
                                                             {"1", "MT", "2.00", "NfeInutilizacao", "https://nfe.sefaz.mt.gov.br/nfews/v2/services/NfeInutilizacao2"},
                                                             {"1", "MT", "2.00", "NfeConsultaProtocolo", "https://nfe.sefaz.mt.gov.br/nfews/v2/services/NfeConsulta2"},
                                                             {"1", "MT", "2.00", "NfeStatusServico", "https://nfe.sefaz.mt.gov.br/nfews/v2/services/NfeStatusServico2"},
                                                             {"1", "MT", "2.00", "NfeConsultaCadastro", "https://nfe.sefaz.mt.gov.br/nfews/v2/services/CadConsultaCadastro2"},
                                                             {"1", "MT", "2.00", "RecepcaoEvento", "https://nfe.sefaz.mt.gov.br/nfews/v2/services/RecepcaoEvento?wsdl"},
                                                             {"1", "PE", "2.00", "NfeRecepcao", "https://nfe.sefaz.pe.gov.br/nfe-service/services/NfeRecepcao2"},
                                                             {"1", "PE", "2.00", "NfeRetRecepcao", "https://nfe.sefaz.pe.gov.br/nfe-service/services/NfeRetRecepcao2"},
                                                             {"1", "PE", "2.00", "NfeCancelamento", "https://nfe.sefaz.pe.gov.br/nfe-service/services/NfeCancelamento2"},
                                                             {"1", "PE", "2.00", "NfeInutilizacao", "https://nfe.sefaz.pe.gov.br/nfe-service/services/NfeInutilizacao2"},
                                                             {"1", "PE", "2.00", "NfeConsultaProtocolo", "https://nfe.sefaz.pe.gov.br/nfe-service/services/NfeConsulta2"},
                                                             {"1", "PE", "2.00", "NfeStatusServico", "https://nfe.sefaz.pe.gov.br/nfe-service/services/NfeStatusServico2"},
                                                             {"1", "PE", "2.00", "NfeConsultaCadastro", "https://nfe.sefaz.pe.gov.br/nfe-service/services/CadConsultaCadastro2"},
                                                             {"1", "PE", "2.00", "RecepcaoEvento", "https://nfe.sefaz.pe.gov.br/nfe-service/services/RecepcaoEvento"},
                                                             {"1", "PR", "2.00", "NfeRecepcao", "https://nfe2.fazenda.pr.gov.br/nfe/NFeRecepcao2"},
                                                             {"1", "PR", "2.00", "NfeRetRecepcao", "https://nfe2.fazenda.pr.gov.br/nfe/NFeRetRecepcao2"},
                                                             {"1", "PR", "2.00", "NfeCancelamento", "https://nfe2.fazenda.pr.gov.br/nfe/NFeCancelamento2"},
                                                             {"1", "PR", "2.00", "NfeInutilizacao", "https://nfe2.fazenda.pr.gov.br/nfe/NFeInutilizacao2"},
                                                             {"1", "PR", "2.00", "NfeConsultaProtocolo", "https://nfe2.fazenda.pr.gov.br/nfe/NFeConsulta2"},
                                                             {"1", "PR", "2.00", "NfeStatusServico", "https://nfe2.fazenda.pr.gov.br/nfe/NFeStatusServico2"},
                                                             {"1", "RS", "2.00", "NfeRecepcao", "https://nfe.sefaz.rs.gov.br/ws/Nferecepcao/NFeRecepcao2.asmx"},
                                                             {"1", "RS", "2.00", "NfeRetRecepcao", "https://nfe.sefaz.rs.gov.br/ws/NfeRetRecepcao/NfeRetRecepcao2.asmx"},
                                                             {"1", "RS", "2.00", "NfeCancelamento", "https://nfe.sefaz.rs.gov.br/ws/NfeCancelamento/NfeCancelamento2.asmx"},
                                                             {"1", "RS", "2.00", "NfeInutilizacao", "https://nfe.sefaz.rs.gov.br/ws/nfeinutilizacao/nfeinutilizacao2.asmx"},
                                                             {"1", "RS", "2.00", "NfeConsultaProtocolo", "https://nfe.sefaz.rs.gov.br/ws/NfeConsulta/NfeConsulta2.asmx"},
                                                             {"1", "RS", "2.00", "NfeStatusServico", "https://nfe.sefaz.rs.gov.br/ws/NfeStatusServico/NfeStatusServico2.asmx"},
                                                             {"1", "RS", "2.00", "NfeConsultaCadastro", "https://sef.sefaz.rs.gov.br/ws/cadconsultacadastro/cadconsultacadastro2.asmx"},
                                                             {"1", "RS", "2.00", "RecepcaoEvento", "https://nfe.sefaz.rs.gov.br/ws/recepcaoevento/recepcaoevento.asmx"},
                                                             {"1", "RN", "2.00", "NfeRecepcao", "https://www.sefazvirtual.fazenda.gov.br/NfeRecepcao2/NfeRecepcao2.asmx"},
                                                             {"1", "RN", "2.00", "NfeRetRecepcao", "https://www.sefazvirtual.fazenda.gov.br/NFeRetRecepcao2/NFeRetRecepcao2.asmx"},
                                                             {"1", "RN", "2.00", "NfeCancelamento", "https://www.sefazvirtual.fazenda.gov.br/NFeCancelamento2/NFeCancelamento2.asmx"},
                                                             {"1", "RN", "2.00", "NfeInutilizacao", "https://www.sefazvirtual.fazenda.gov.br/NFeInutilizacao2/NFeInutilizacao2.asmx"},
                                                             {"1", "RN", "2.00", "NfeConsultaProtocolo", "https://www.sefazvirtual.fazenda.gov.br/nfeconsulta2/nfeconsulta2.asmx"},
                                                             {"1", "RN", "2.00", "NfeConsultaCadastro", "https://webservice.set.rn.gov.br/projetonfeprod/set_nfe/servicos/CadConsultaCadastroWS.asmx"},
                                                             {"1", "RN", "2.00", "NfeStatusServico", "https://www.sefazvirtual.fazenda.gov.br/NFeStatusServico2/NFeStatusServico2.asmx"},
                                                             {"1", "RN", "2.00", "RecepcaoEvento", "https://www.sefazvirtual.fazenda.gov.br/RecepcaoEvento/RecepcaoEvento.asmx"},
                                                             {"1", "SP", "2.00", "NfeRecepcao", "https://nfe.fazenda.sp.gov.br/nfeweb/services/nferecepcao2.asmx"},
                                                             {"1", "SP", "2.00", "NfeRetRecepcao", "https://nfe.fazenda.sp.gov.br/nfeweb/services/nferetrecepcao2.asmx"},
                                                             {"1", "SP", "2.00", "NfeCancelamento", "https://nfe.fazenda.sp.gov.br/nfeweb/services/nfecancelamento2.asmx"},
                                                             {"1", "SP", "2.00", "NfeInutilizacao", "https://nfe.fazenda.sp.gov.br/nfeweb/services/nfeinutilizacao2.asmx"},
                                                             {"1", "SP", "2.00", "NfeConsultaProtocolo", "https://nfe.fazenda.sp.gov.br/nfeweb/services/nfeconsulta2.asmx"},
                                                             {"1", "SP", "2.00", "NfeStatusServico", "https://nfe.fazenda.sp.gov.br/nfeweb/services/nfestatusservico2.asmx"},
                                                             {"1", "SP", "2.00", "NfeConsultaCadastro", "https://nfe.fazenda.sp.gov.br/nfeweb/services/cadconsultacadastro2.asmx"},
                                                             {"1", "SP", "2.00", "RecepcaoEvento", "https://nfe.fazenda.sp.gov.br/eventosWEB/services/RecepcaoEvento.asmx"},
                                                             {"1", "SVRS", "2.00", "NfeRecepcao", "https://nfe.sefazvirtual.rs.gov.br/ws/Nferecepcao/NFeRecepcao2.asmx"},
                                                             {"1", "SVRS", "2.00", "NfeRetRecepcao", "https://nfe.sefazvirtual.rs.gov.br/ws/NfeRetRecepcao/NfeRetRecepcao2.asmx"},
                                                             {"1", "SVRS", "2.00", "NfeCancelamento", "https://nfe.sefazvirtual.rs.gov.br/ws/NfeCancelamento/NfeCancelamento2.asmx"},
                                                             {"1", "SVRS", "2.00", "NfeInutilizacao", "https://nfe.sefazvirtual.rs.gov.br/ws/nfeinutilizacao/nfeinutilizacao2.asmx"},
                                                             {"1", "SVRS", "2.00", "NfeConsultaProtocolo", "https://nfe.sefazvirtual.rs.gov.br/ws/NfeConsulta/NfeConsulta2.asmx"},
                                                             {"1", "SVRS", "2.00", "NfeStatusServico", "https://nfe.sefazvirtual.rs.gov.br/ws/NfeStatusServico/NfeStatusServico2.asmx"},
                                                             {"1", "SVRS", "2.00", "RecepcaoEvento", "https://nfe.sefazvirtual.rs.gov.br/ws/recepcaoevento/recepcaoevento.asmx"},
                                                             {"1", "SVAN", "2.00", "NfeRecepcao", "https://www.sefazvirtual.fazenda.gov.br/NfeRecepcao2/NfeRecepcao2.asmx"},
                                                             {"1", "SVAN", "2.00", "NfeRetRecepcao", "https://www.sefazvirtual.fazenda.gov.br/NFeRetRecepcao2/NFeRetRecepcao2.asmx"},
                                                             {"1", "SVAN", "2.00", "NfeCancelamento", "https://www.sefazvirtual.fazenda.gov.br/NFeCancelamento2/NFeCancelamento2.asmx"},
                                                             {"1", "SVAN", "2.00", "NfeInutilizacao", "https://www.sefazvirtual.fazenda.gov.br/NFeInutilizacao2/NFeInutilizacao2.asmx"},
                                                             {"1", "SVAN", "2.00", "NfeConsultaProtocolo", "https://www.sefazvirtual.fazenda.gov.br/nfeconsulta2/nfeconsulta2.asmx"},
                                                             {"1", "SVAN", "2.00", "NfeStatusServico", "https://www.sefazvirtual.fazenda.gov.br/NFeStatusServico2/NFeStatusServico2.asmx"},
                                                             {"1", "SVAN", "2.00", "RecepcaoEvento", "https://www.sefazvirtual.fazenda.gov.br/RecepcaoEvento/RecepcaoEvento.asmx"},
                                                             {"1", "SCAN", "2.00", "NfeRecepcao", "https://www.scan.fazenda.gov.br/NfeRecepcao2/NfeRecepcao2.asmx"},
                                                             {"1", "SCAN", "2.00", "NfeRetRecepcao", "https://www.scan.fazenda.gov.br/NfeRetRecepcao2/NfeRetRecepcao2.asmx"},
                                                             {"1", "SCAN", "2.00", "NfeCancelamento", "https://www.scan.fazenda.gov.br/NfeCancelamento2/NfeCancelamento2.asmx"},
                                                             {"1", "SCAN", "2.00", "NfeInutilizacao", "https://www.scan.fazenda.gov.br/NfeInutilizacao2/NfeInutilizacao2.asmx"},
                                                             {"1", "SCAN", "2.00", "NfeConsultaProtocolo", "https://www.scan.fazenda.gov.br/NfeConsulta2/NfeConsulta2.asmx"},
                                                             {"1", "SCAN", "2.00", "NfeStatusServico", "https://www.scan.fazenda.gov.br/NFeStatusServico2/NFeStatusServico2.asmx"},
                                                             {"1", "SCAN", "2.00", "RecepcaoEvento", "https://www.scan.fazenda.gov.br/RecepcaoEvento/RecepcaoEvento.asmx"},
                                                             {"2", "AM", "2.00", "NfeRecepcao", "https://homnfe.sefaz.am.gov.br/services2/services/NfeRecepcao2"},
                                                             {"2", "AM", "2.00", "NfeRetRecepcao", "https://homnfe.sefaz.am.gov.br/services2/services/NfeRetRecepcao2"},
                                                             {"2", "AM", "2.00", "NfeCancelamento", "https://homnfe.sefaz.am.gov.br/services2/services/NfeCancelamento2"},
                                                             {"2", "AM", "2.00", "NfeInutilizacao", "https://homnfe.sefaz.am.gov.br/services2/services/NfeInutilizacao2"},
                                                             {"2", "AM", "2.00", "NfeConsultaProtocolo", "https://homnfe.sefaz.am.gov.br/services2/services/NfeConsulta2"},
                                                             {"2", "AM", "2.00", "NfeStatusServico", "https://homnfe.sefaz.am.gov.br/services2/services/NfeStatusServico2"},
                                                             {"2", "AM", "2.00", "NfeConsultaCadastro", "https://homnfe.sefaz.am.gov.br/services2/services/cadconsultacadastro2"},
                                                             {"2", "AM", "2.00", "RecepcaoEvento", "https://homnfe.sefaz.am.gov.br/services2/services/RecepcaoEvento"},
                                                             {"2", "BA", "2.00", "NfeRecepcao", "https://hnfe.sefaz.ba.gov.br/webservices/nfenw/NfeRecepcao2.asmx"},
                                                             {"2", "BA", "2.00", "NfeRetRecepcao", "https://hnfe.sefaz.ba.gov.br/webservices/nfenw/NfeRetRecepcao2.asmx"},
                                                             {"2", "BA", "2.00", "NfeCancelamento", "https://hnfe.sefaz.ba.gov.br/webservices/nfenw/NfeCancelamento2.asmx"},
                                                             {"2", "BA", "2.00", "NfeInutilizacao", "https://hnfe.sefaz.ba.gov.br/webservices/nfenw/NfeInutilizacao2.asmx"},
                                                             {"2", "BA", "2.00", "NfeConsultaProtocolo", "https://hnfe.sefaz.ba.gov.br/webservices/nfenw/NfeConsulta2.asmx"},
                                                             {"2", "BA", "2.00", "NfeStatusServico", "https://hnfe.sefaz.ba.gov.br/webservices/nfenw/NfeStatusServico2.asmx"},
                                                             {"2", "BA", "2.00", "NfeConsultaCadastro", "https://hnfe.sefaz.ba.gov.br/webservices/nfenw/CadConsultaCadastro2.asmx"},
                                                             {"2", "BA", "2.00", "RecepcaoEvento", "https://hnfe.sefaz.ba.gov.br/webservices/sre/RecepcaoEvento.asmx"},
                                                             {"2", "CE", "2.00", "NfeRecepcao", "https://nfeh.sefaz.ce.gov.br/nfe2/services/NfeRecepcao2"},
                                                             {"2", "CE", "2.00", "NfeRetRecepcao", "https://nfeh.sefaz.ce.gov.br/nfe2/services/NfeRetRecepcao2"},
                                                             {"2", "CE", "2.00", "NfeCancelamento", "https://nfeh.sefaz.ce.gov.br/nfe2/services/NfeCancelamento2"},
                                                             {"2", "CE", "2.00", "NfeInutilizacao", "https://nfeh.sefaz.ce.gov.br/nfe2/services/NfeInutilizacao2"},
                                                             {"2", "CE", "2.00", "NfeConsultaProtocolo", "https://nfeh.sefaz.ce.gov.br/nfe2/services/NfeConsulta2"},
                                                             {"2", "CE", "2.00", "NfeStatusServico", "https://nfeh.sefaz.ce.gov.br/nfe2/services/NfeStatusServico2"},
                                                             {"2", "CE", "2.00", "NfeConsultaCadastro", "https://nfeh.sefaz.ce.gov.br/nfe2/services/NfeCadConsultaCadastro2"},
                                                             {"2", "CE", "2.00", "RecepcaoEvento", "https://nfeh.sefaz.ce.gov.br/nfe2/services/RecepcaoEvento"},
                                                             {"2", "GO", "2.00", "NfeRecepcao", "https://homolog.sefaz.go.gov.br/nfe/services/v2/NfeRecepcao2?wsdl"},
                                                             {"2", "GO", "2.00", "NfeRetRecepcao", "https://homolog.sefaz.go.gov.br/nfe/services/v2/NfeRetRecepcao2?wsdl"},
                                                             {"2", "GO", "2.00", "NfeCancelamento", "https://homolog.sefaz.go.gov.br/nfe/services/v2/NfeCancelamento2?wsdl"},
                                                             {"2", "GO", "2.00", "NfeInutilizacao", "https://homolog.sefaz.go.gov.br/nfe/services/v2/NfeInutilizacao2?wsdl"},
                                                             {"2", "GO", "2.00", "NfeConsultaProtocolo", "https://homolog.sefaz.go.gov.br/nfe/services/v2/NfeConsulta2?wsdl"},
                                                             {"2", "GO", "2.00", "NfeStatusServico", "https://homolog.sefaz.go.gov.br/nfe/services/v2/NfeStatusServico2?wsdl"},
                                                             {"2", "GO", "2.00", "RecepcaoEvento", "https://homolog.sefaz.go.gov.br/nfe/services/v2/NfeRecepcaoEvento?wsdl"},
                                                             {"2", "MT", "2.00", "NfeRecepcao", "https://homologacao.sefaz.mt.gov.br/nfews/v2/services/NfeRecepcao2"},
                                                             {"2", "MT", "2.00", "NfeRetRecepcao", "https://homologacao.sefaz.mt.gov.br/nfews/v2/services/NfeRetRecepcao2"},
                                                             {"2", "MT", "2.00", "NfeCancelamento", "https://homologacao.sefaz.mt.gov.br/nfews/v2/services/NfeCancelamento2"},
                                                             {"2", "MT", "2.00", "NfeInutilizacao", "https://homologacao.sefaz.mt.gov.br/nfews/v2/services/NfeInutilizacao2"},
                                                             {"2", "MT", "2.00", "NfeConsultaProtocolo", "https://homologacao.sefaz.mt.gov.br/nfews/v2/services/NfeConsulta2"},
                                                             {"2", "MT", "2.00", "NfeStatusServico", "https://homologacao.sefaz.mt.gov.br/nfews/v2/services/NfeStatusServico2"},
                                                             {"2", "MT", "2.00", "NfeStatusServico", "https://homologacao.sefaz.mt.gov.br/nfews/v2/services/NfeStatusServico2"},
                                                             {"2", "MS", "2.00", "NfeRecepcao", "https://homologacao.nfe.ms.gov.br/homologacao/services2/NfeRecepcao2"},
                                                             {"2", "MS", "2.00", "NfeRetRecepcao", "https://homologacao.nfe.ms.gov.br/homologacao/services2/NfeRetRecepcao2"},
                                                             {"2", "MS", "2.00", "NfeCancelamento", "https://homologacao.nfe.ms.gov.br/homologacao/services2/NfeCancelamento2"},
                                                             {"2", "MS", "2.00", "NfeInutilizacao", "https://homologacao.nfe.ms.gov.br/homologacao/services2/NfeInutilizacao2"},
                                                             {"2", "MS", "2.00", "NfeConsultaProtocolo", "https://homologacao.nfe.ms.gov.br/homologacao/services2/NfeConsulta2"},
                                                             {"2", "MS", "2.00", "NfeStatusServico", "https://homologacao.nfe.ms.gov.br/homologacao/services2/NfeStatusServico2"},
                                                             {"2", "MS", "2.00", "NfeConsultaCadastro", "https://homologacao.nfe.ms.gov.br/homologacao/services2/CadConsultaCadastro2"},
                                                             {"2", "MS", "2.00", "RecepcaoEvento", "https://homologacao.nfe.ms.gov.br/homologacao/services2/RecepcaoEvento"},
                                                             {"2", "MG", "2.00", "NfeRecepcao", "https://hnfe.fazenda.mg.gov.br/nfe2/services/NfeRecepcao2"},
                                                             {"2", "MG", "2.00", "NfeRetRecepcao", "https://hnfe.fazenda.mg.gov.br/nfe2/services/NfeRetRecepcao2"},
                                                             {"2", "MG", "2.00", "NfeCancelamento", "https://hnfe.fazenda.mg.gov.br/nfe2/services/NfeCancelamento2"},
                                                             {"2", "MG", "2.00", "NfeInutilizacao", "https://hnfe.fazenda.mg.gov.br/nfe2/services/NfeInutilizacao2"},
                                                             {"2", "MG", "2.00", "NfeConsultaProtocolo", "https://hnfe.fazenda.mg.gov.br/nfe2/services/NfeConsulta2"},
                                                             {"2", "MG", "2.00", "NfeStatusServico", "https://hnfe.fazenda.mg.gov.br/nfe2/services/NfeStatus2"},
                                                             {"2", "MG", "2.00", "RecepcaoEvento", "https://hnfe.fazenda.mg.gov.br/nfe2/services/RecepcaoEvento"},
                                                             {"2", "PR", "2.00", "NfeRecepcao", "https://homologacao.nfe2.fazenda.pr.gov.br/nfe/NFeRecepcao2"},
                                                             {"2", "PR", "2.00", "NfeRetRecepcao", "https://homologacao.nfe2.fazenda.pr.gov.br/nfe/NFeRetRecepcao2"},
                                                             {"2", "PR", "2.00", "NfeCancelamento", "https://homologacao.nfe2.fazenda.pr.gov.br/nfe/NFeCancelamento2"},
                                                             {"2", "PR", "2.00", "NfeInutilizacao", "https://homologacao.nfe2.fazenda.pr.gov.br/nfe/NFeInutilizacao2"},
                                                             {"2", "PR", "2.00", "NfeConsultaProtocolo", "https://homologacao.nfe2.fazenda.pr.gov.br/nfe/NFeConsulta2"},
                                                             {"2", "PR", "2.00", "NfeStatusServico", "https://homologacao.nfe2.fazenda.pr.gov.br/nfe/NFeStatusServico2"},
                                                             {"2", "PE", "2.00", "NfeRecepcao", "https://nfehomolog.sefaz.pe.gov.br/nfe-service/services/NfeRecepcao2"},
                                                             {"2", "PE", "2.00", "NfeRetRecepcao", "https://nfehomolog.sefaz.pe.gov.br/nfe-service/services/NfeRetRecepcao2"},
                                                             {"2", "PE", "2.00", "NfeCancelamento", "https://nfehomolog.sefaz.pe.gov.br/nfe-service/services/NfeCancelamento2"},
                                                             {"2", "PE", "2.00", "NfeInutilizacao", "https://nfehomolog.sefaz.pe.gov.br/nfe-service/services/NfeInutilizacao2"},
                                                             {"2", "PE", "2.00", "NfeConsultaProtocolo", "https://nfehomolog.sefaz.pe.gov.br/nfe-service/services/NfeConsulta2"},
                                                             {"2", "PE", "2.00", "NfeStatusServico", "https://nfehomolog.sefaz.pe.gov.br/nfe-service/services/NfeStatusServico2"},
                                                             {"2", "PE", "2.00", "RecepcaoEvento", "https://nfehomolog.sefaz.pe.gov.br/nfe-service/services/RecepcaoEvento"},
                                                             {"2", "RS", "2.00", "NfeRecepcao", "https://homologacao.nfe.sefaz.rs.gov.br/ws/Nferecepcao/NFeRecepcao2.asmx"},
                                                             {"2", "RS", "2.00", "NfeRetRecepcao", "https://homologacao.nfe.sefaz.rs.gov.br/ws/NfeRetRecepcao/NfeRetRecepcao2.asmx"},
                                                             {"2", "RS", "2.00", "NfeCancelamento", "https://homologacao.nfe.sefaz.rs.gov.br/ws/NfeCancelamento/NfeCancelamento2.asmx"},
                                                             {"2", "RS", "2.00", "NfeInutilizacao", "https://homologacao.nfe.sefaz.rs.gov.br/ws/nfeinutilizacao/nfeinutilizacao2.asmx"},
                                                             {"2", "RS", "2.00", "NfeConsultaProtocolo", "https://homologacao.nfe.sefaz.rs.gov.br/ws/NfeConsulta/NfeConsulta2.asmx"},
                                                             {"2", "RS", "2.00", "NfeStatusServico", "https://homologacao.nfe.sefaz.rs.gov.br/ws/NfeStatusServico/NfeStatusServico2.asmx"},
                                                             {"2", "RS", "2.00", "RecepcaoEvento", "https://homologacao.nfe.sefaz.rs.gov.br/ws/recepcaoevento/recepcaoevento.asmx"},
                                                             {"2", "SP", "2.00", "NfeRecepcao", "https://homologacao.nfe.fazenda.sp.gov.br/nfeweb/services/NfeRecepcao2.asmx"},
                                                             {"2", "SP", "2.00", "NfeRetRecepcao", "https://homologacao.nfe.fazenda.sp.gov.br/nfeweb/services/NfeRetRecepcao2.asmx"},
                                                             {"2", "SP", "2.00", "NfeCancelamento", "https://homologacao.nfe.fazenda.sp.gov.br/nfeweb/services/NfeCancelamento2.asmx"},
                                                             {"2", "SP", "2.00", "NfeInutilizacao", "https://homologacao.nfe.fazenda.sp.gov.br/nfeweb/services/NfeInutilizacao2.asmx"},
                                                             {"2", "SP", "2.00", "NfeConsultaProtocolo", "https://homologacao.nfe.fazenda.sp.gov.br/nfeweb/services/NfeConsulta2.asmx"},
                                                             {"2", "SP", "2.00", "NfeStatusServico", "https://homologacao.nfe.fazenda.sp.gov.br/nfeweb/services/NfeStatusServico2.asmx"},
                                                             {"2", "SP", "2.00", "NfeConsultaCadastro", "https://homologacao.nfe.fazenda.sp.gov.br/nfeweb/services/CadConsultaCadastro2.asmx"},
                                                             {"2", "SP", "2.00", "RecepcaoEvento", "https://homologacao.nfe.fazenda.sp.gov.br/eventosWEB/services/RecepcaoEvento.asmx"},
                                                             {"2", "SVRS", "2.00", "NfeRecepcao", "https://homologacao.nfe.sefazvirtual.rs.gov.br/ws/Nferecepcao/NFeRecepcao2.asmx"},
                                                             {"2", "SVRS", "2.00", "NfeRetRecepcao", "https://homologacao.nfe.sefazvirtual.rs.gov.br/ws/NfeRetRecepcao/NfeRetRecepcao2.asmx"},
                                                             {"2", "SVRS", "2.00", "NfeCancelamento", "https://homologacao.nfe.sefazvirtual.rs.gov.br/ws/NfeCancelamento/NfeCancelamento2.asmx"},
                                                             {"2", "SVRS", "2.00", "NfeInutilizacao", "https://homologacao.nfe.sefazvirtual.rs.gov.br/ws/nfeinutilizacao/nfeinutilizacao2.asmx"},
                                                             {"2", "SVRS", "2.00", "NfeConsultaProtocolo", "https://homologacao.nfe.sefazvirtual.rs.gov.br/ws/NfeConsulta/NfeConsulta2.asmx"},
                                                             {"2", "SVRS", "2.00", "NfeStatusServico", "https://homologacao.nfe.sefazvirtual.rs.gov.br/ws/NfeStatusServico/NfeStatusServico2.asmx"},
                                                             {"2", "SVRS", "2.00", "RecepcaoEvento", "https://homologacao.nfe.sefazvirtual.rs.gov.br/ws/recepcaoevento/recepcaoevento.asmx"},
                                                             {"2", "SVAN", "2.00", "NfeRecepcao", "https://hom.sefazvirtual.fazenda.gov.br/NfeRecepcao2/NfeRecepcao2.asmx"},
                                                             {"2", "SVAN", "2.00", "NfeRetRecepcao", "https://hom.sefazvirtual.fazenda.gov.br/NfeRetRecepcao2/NfeRetRecepcao2.asmx"},
                                                             {"2", "SVAN", "2.00", "NfeCancelamento", "https://hom.sefazvirtual.fazenda.gov.br/NfeCancelamento2/NfeCancelamento2.asmx"},
                                                             {"2", "SVAN", "2.00", "NfeInutilizacao", "https://hom.sefazvirtual.fazenda.gov.br/NfeInutilizacao2/NfeInutilizacao2.asmx"},
                                                             {"2", "SVAN", "2.00", "NfeConsultaProtocolo", "https://hom.sefazvirtual.fazenda.gov.br/NfeConsulta2/NfeConsulta2.asmx"},
                                                             {"2", "SVAN", "2.00", "NfeStatusServico", "https://hom.sefazvirtual.fazenda.gov.br/NfeStatusServico2/NfeStatusServico2.asmx"},
                                                             {"2", "SVAN", "2.00", "RecepcaoEvento", "https://hom.sefazvirtual.fazenda.gov.br/RecepcaoEvento/RecepcaoEvento.asmx"},
                                                             {"2", "SCAN", "2.00", "NfeRecepcao", "https://hom.nfe.fazenda.gov.br/SCAN/NfeRecepcao2/NfeRecepcao2.asmx"},
                                                             {"2", "SCAN", "2.00", "NfeRetRecepcao", "https://hom.nfe.fazenda.gov.br/SCAN/NfeRetRecepcao2/NfeRetRecepcao2.asmx"},
                                                             {"2", "SCAN", "2.00", "NfeCancelamento", "https://hom.nfe.fazenda.gov.br/SCAN/NfeCancelamento2/NfeCancelamento2.asmx"},
                                                             {"2", "SCAN", "2.00", "NfeInutilizacao", "https://hom.nfe.fazenda.gov.br/SCAN/NfeInutilizacao2/NfeInutilizacao2.asmx"},
                                                             {"2", "SCAN", "2.00", "NfeConsultaProtocolo", "https://hom.nfe.fazenda.gov.br/SCAN/NfeConsulta2/NfeConsulta2.asmx"},
                                                             {"2", "SCAN", "2.00", "NfeStatusServico", "https://hom.nfe.fazenda.gov.br/SCAN/NfeStatusServico2/NfeStatusServico2.asmx"}}
    '-----------------------------------------------------------------------------------------------------------------------
    Public gURL_NfeRecepcao As String   'Local onde é transmitido a Nfe. Este caminho é automático conforme o estado.
    Public gURL_NfeRetRecepcao As String   'Local onde é retornado o retorno da transmissão. Este caminho é automático conforme o estado.
    ''' <summary>
    ''' Column 3 of gsDataService names this service 'NfeConsultaProtocolo', so that is the text a
    ''' gFunProcuraService lookup for it has to use.
    ''' </summary>
    Public gURL_NfeConsulta As String   'Local onde é consultado uma nota. Este caminho é automático conforme o estado.
    ''' <summary>
    ''' The table lists this service as 'NfeConsultaCadastro', not under the name in this field.
    ''' Several states, PR among them, have no row for it at all, and a lookup for them returns an
    ''' empty string.
    ''' </summary>
    Public gURL_CadConsultaCadastro As String   'Local onde é consultado o cadastro de um contribuinte. Este caminho é automático conforme o estado.
    Public gURL_NfeStatusServico As String   'Local onde é consultado o status do servico. Este caminho é automático conforme o estado.
    Public gURL_NfeCancelamento As String  'Local onde é cancelado uma nota. Este caminho é automático conforme o estado.
    Public gURL_NfeInutilizacao As String 'Local onde é inutilizada uma nota. Este caminho é automático conforme o estado.
    ''' <summary>
    ''' RecepcaoEvento rows exist only with layout version '2.00', and even then not for PR in
    ''' either environment or for the '2' SCAN group, so a lookup outside those rows yields an empty
    ''' string.
    ''' </summary>
    Public gURL_RecepcaoEvento As String 'Local onde é manifestada uma nota. Este caminho é automático conforme o estado.
    '-----------------------------------------------------------------------------------------------------------------------
    Public gMargTop As Single  'Margem-Superior do relatório, quando impresso em impressora matricial.
    Public gMargEsq As Single  'Margem-Esquerda do relatório, quando impresso em impressora matricial.
    '-----------------------------------------------------------------------------------------------------------------------
    Public mnTipAmb As String
    Public mnVersao As String
    Public mnFlaPrtNfFrete As Integer
    Public mnFlaImpFatura As Integer
    Public mnFlaImpDescricao As Integer
    Public mnFlaFaturaVista As Integer
    Public mnFlaImpPedVenda As Integer
    Public mnFlaPrtFreCanh As Integer
    Public mnFlaPrtDtaSai As Integer
    Public mnFlaPrtDadAdic As Integer
    Public gParNfeImpDadAdic As Integer
    Public mnContig As Boolean
    Public mnContig2 As Boolean
    Public msContdhCont As String  'Contingencia retorno data hora
    Public msContxJust As String   'Contingencia retorno justificativa
    '-----------------------------------------------------------------------------------------------------------------------
    Public gParImpRasc As Boolean  'Parametro que indica se imprime recibo de locação no relatório - Dependencia pontual situação IA.
    '-----------------------------------------------------------------------------------------------------------------------
    '//Parâmetro de decimais no valor do produto
    Public gParNfeDecVlrUnit As Integer
    Public gParNfeDecICMS As Integer
#End Region
    '-----------------------------------------------------------------------------------------------------------------------


    Public Function gFunPegaXML(vXML As String, vChave As String) As String
        ' Returns the raw markup of one element, from its opening tag through its closing tag. It
        ' finds the element by plain text search in vXML rather than by XML parsing, so
        ' attributes, whitespace and namespace declarations inside it come back exactly as
        ' written.
        Dim lsCampo As String
        lsCampo = vXML
        ' The first occurrence of '<' & vChave wins, and it is a prefix match: vChave 'dest' also
        ' stops at '<destino'. If the tag does not occur at all, InStr gives 0 and Mid rejects a
        ' start of 0 with an ArgumentException, so callers must only ask for tags they know are
        ' present.
        lsCampo = Mid(vXML, InStr(lsCampo, "<" & vChave))
        ' The length is the closing tag's position plus its length minus one, counted within the
        ' already-cut text. Example: vXML '<a><cStat>100</cStat></a>' with vChave 'cStat' has the
        ' opening tag at 4. The cut text '<cStat>100</cStat></a>' has '</cStat>' at 11, so 11 + 8
        ' - 1 = 18 characters, exactly '<cStat>100</cStat>'. With no closing tag, including a
        ' self-closing '<cStat/>', InStr gives 0 and only the first 7 characters come back.
        lsCampo = Mid(lsCampo, 1, InStr(lsCampo, "</" & vChave & ">") + Len("</" & vChave & ">") - 1)
        gFunPegaXML = lsCampo
    End Function
    ''' <summary>
    ''' Reads the version attribute of the first infNFe element from raw XML text by fixed offsets.
    ''' It assumes the attribute is written exactly as versao="x.xx", with no spaces around '=' and
    ''' a value four characters long.
    ''' </summary>
    Public Function gFunPegaVersao(vXML As String) As String
        Dim lsCampo As String

        lsCampo = vXML
        ' Everything before the first '<infNFe' is dropped. If that text is absent, InStr returns
        ' 0 and Mid raises an ArgumentException, so the input must contain the element.
        lsCampo = Mid(lsCampo, InStr(lsCampo, "<infNFe"))
        ' Cutting at the first '>' keeps the following search inside the infNFe opening tag, so a
        ' 'versao' attribute on any later element cannot be picked up.
        lsCampo = Mid(lsCampo, 1, InStr(lsCampo, ">") - 1)
        ' The +8 skips the six letters of 'versao' plus '=' and the opening quote. Example: in
        ' '<infNFe versao="2.00" Id="..."' the word starts at 9, and 9 + 8 = 17 is the '2'. Four
        ' characters then give '2.00', the same spelling used in column 2 of gsDataService. Spaces
        ' around '=' or a value that is not four characters long shift or cut the result.
        lsCampo = Mid(lsCampo, InStr(lsCampo, "versao") + 8, 4)
        gFunPegaVersao = lsCampo
    End Function
    ''' <summary>
    ''' Turns a number into text that always uses '.' as the decimal separator, because Str ignores
    ''' regional settings. It then removes trailing zeros of the fraction and a dangling point, so
    ''' text such as '12.500' ends as '12.5' and '3.000' ends as '3'.
    ''' </summary>
    Public Function gFunStr(ByVal vValor As Object) As String
        Dim lsValor As String

        ' Str puts a leading space before zero and positive numbers to hold the sign position.
        ' Trim removes it, so the result starts with the first digit or the minus sign.
        lsValor = Trim(Str(vValor))
        ' Only text containing a point is trimmed, so integer text such as '100' keeps its zeros;
        ' at the latest, the point itself ends the loop.
        If InStr(lsValor, ".") > 0 Then
            Do
                ' The point test must come before the digit test. Val('.') is 0, so without this
                ' test '10.0' would lose its '0', then the point, then the zero of the integer
                ' part, and end as '1'. With the test, '10.0' becomes '10.' and then '10'.
                If Mid(lsValor, Len(lsValor), 1) = "." Then
                    ' Removing the point also exits the loop, so zeros in the integer part, as in
                    ' '100.', are never touched.
                    lsValor = Mid(lsValor, 1, Len(lsValor) - 1)
                    Exit Do
                End If
                ' A last digit from 1 to 9 ends the trimming, while a '0' has Val 0 and falls
                ' through to the removal below. Example: in '12.500' both zeros go, then '5' stops
                ' the loop, giving '12.5'.
                If Val(Mid(lsValor, Len(lsValor), 1)) <> 0 Then
                    Exit Do
                End If
                ' Reached only for a trailing '0', which is removed before the next pass looks at
                ' the new last character.
                lsValor = Mid(lsValor, 1, Len(lsValor) - 1)
            Loop
        End If
        gFunStr = lsValor
    End Function
    ''' <summary>
    ''' Repeats vTexto vQtde times by concatenation, so ('0', 3) gives '000' and ('ab', 2) gives
    ''' 'abab'. A vQtde of 0 or less skips the loop and returns an empty string, and so does an
    ''' empty vTexto.
    ''' </summary>
    Public Function gFunString(ByVal vTexto As String, ByVal vQtde As Integer) As String
        Dim lsTexto As String
        Dim li_ContChar As Integer
        lsTexto = ""
        For li_ContChar = 1 To vQtde
            lsTexto = lsTexto & vTexto
        Next
        gFunString = lsTexto
    End Function
    ''' <summary>
    ''' Replaces every occurrence of one character with another, in place. Each pass finds the first
    ''' remaining vCharOld, and the Mid statement overwrites exactly one character there with the
    ''' first character of vCharNew, so the string length never changes. Both arguments are expected
    ''' to be single, non-empty characters. Example: ('1,234,5', ',', '.') takes two passes and
    ''' returns '1.234.5'.
    ''' </summary>
    Public Function gFunStrSubstitui(ByVal vTexto As String, ByVal vCharOld As String, ByVal vCharNew As String) As String
        ' The search starts from the beginning on every pass, and the loop ends once no vCharOld
        ' remains anywhere in the text.
        Do While InStr(vTexto, vCharOld) > 0
            Mid(vTexto, InStr(vTexto, vCharOld), 1) = vCharNew
        Loop
        gFunStrSubstitui = vTexto
    End Function
    ''' <summary>
    ''' Builds, but does not run, a SQL Server script that adds column vCampo of type vTipo to table
    ''' vTabela. The column is added only when the table exists and lacks it, so running the
    ''' returned script a second time does nothing once the column is there.
    ''' </summary>
    Public Function gFunSQLCriaCampo(ByVal vTabela As String, ByVal vCampo As String, ByVal vTipo As String) As String
        Dim lsValor As String
        lsValor = ""
        ' There is no BEGIN/END, so each IF controls only the single statement after it: the outer
        ' IF governs the inner IF, and the inner IF governs the ALTER TABLE. Any statement
        ' appended after the ALTER would run unconditionally.
        lsValor = lsValor & "IF EXISTS( SELECT "
        lsValor = lsValor & "               SysObjects.Name "
        lsValor = lsValor & "            FROM "
        lsValor = lsValor & "               SysObjects "
        lsValor = lsValor & "            WHERE "
        ' The check looks in SysObjects by name alone, without filtering on object type, so any
        ' object with that name, not only a table, satisfies it. Names are trimmed here and in the
        ' ALTER, so padded arguments still match.
        lsValor = lsValor & "               SysObjects.Name = '" & Trim(vTabela) & "' ) "
        lsValor = lsValor & "   IF NOT EXISTS( SELECT "
        lsValor = lsValor & "                     SysObjects.Name "
        lsValor = lsValor & "                  FROM "
        lsValor = lsValor & "                     SysColumns "
        ' The WHERE condition on SysObjects.Name discards the unmatched rows a LEFT JOIN would
        ' keep, so this acts as an inner join. It finds the column only when the column belongs to
        ' an object of that name.
        lsValor = lsValor & "                     LEFT JOIN SysObjects "
        lsValor = lsValor & "                        ON SysColumns.id = SysObjects.id "
        lsValor = lsValor & "                  WHERE "
        lsValor = lsValor & "                     SysObjects.Name = '" & Trim(vTabela) & "' AND "
        lsValor = lsValor & "                     SysColumns.Name = '" & Trim(vCampo) & "'  ) "
        ' Example: ('Produto', 'Peso', 'numeric(12,3)') ends with 'ALTER TABLE Produto ADD Peso
        ' numeric(12,3)'. vTipo is copied as-is, so it can carry NULL, NOT NULL or DEFAULT
        ' clauses. SQL Server refuses NOT NULL without a DEFAULT on a table that already has rows.
        lsValor = lsValor & "       ALTER TABLE " & Trim(vTabela) & " "
        lsValor = lsValor & "          ADD " & Trim(vCampo) & " " & Trim(vTipo) & " "
        lsValor = lsValor & " "
        gFunSQLCriaCampo = lsValor
    End Function
    ''' <summary>
    ''' Removes and returns the first field of a delimited list. rsPalavra is ByRef and is shortened
    ''' to the text after the delimiter, so callers repeat the call until rsPalavra is empty.
    ''' Example with ';': 'a;;b' gives 'a', then '' for the empty field, then 'b', after which
    ''' rsPalavra is ''.
    ''' </summary>
    Public Function gFunPegaPalDelimitado(ByRef rsPalavra As String, ByVal Delimitador As String) As String
        ' An empty delimiter becomes ';', since an empty search string would otherwise match at
        ' position 1 on every call.
        If Delimitador = "" Then
            Delimitador = ";"
        End If
        If InStr(rsPalavra, Delimitador) > 0 Then
            ' Returns the text before the delimiter; a delimiter in the first position gives an
            ' empty field.
            gFunPegaPalDelimitado = Mid(rsPalavra, 1, InStr(rsPalavra, Delimitador) - 1)
            ' The remainder starts one character after the delimiter's position, skipping exactly
            ' the width of a one-character delimiter such as the default ';'. A trailing
            ' delimiter, as in 'a;', leaves '', so no extra empty field follows.
            rsPalavra = Mid(rsPalavra, InStr(rsPalavra, Delimitador) + 1)
        Else
            ' With no delimiter left, the whole text is the last field, and rsPalavra is emptied,
            ' which ends a loop that runs while rsPalavra is not empty.
            gFunPegaPalDelimitado = rsPalavra
            rsPalavra = ""
        End If
    End Function
    ''' <summary>
    ''' Flattens the first numLinhas rows of a DataTable into one string, one delimited line per
    ''' row. Each value is trimmed, and DBNull is replaced by nullExpr.
    ''' </summary>
    Public Function GetString(ByVal dt As DataTable, ByVal numLinhas As Integer, ByVal delimitadorColunas As String, ByVal delimitadorLinhas As String, ByVal nullExpr As String) As String
        'retorna valor vbCrLf, nao sei cm funciona ... rotina original convertida da Microsoft
        'atraves do Assistente para Conversão do VB.Net
        Dim strNL As String = System.Environment.NewLine
        Dim strItem As String
        Dim elem As Object

        ' A negative numLinhas means all rows. Otherwise it is capped at the row count: 10 on a
        ' 5-row table gives 5, and 0 gives no rows and an empty result.
        If numLinhas < 0 Then
            numLinhas = dt.Rows.Count
        Else
            numLinhas = Math.Min(numLinhas, dt.Rows.Count)
        End If

        ' Only Nothing triggers these defaults (tab, CR LF, empty text). An empty string passed in
        ' is kept, which gives values with no separator between them.
        If delimitadorColunas Is Nothing Then
            delimitadorColunas = vbTab
        End If
        If delimitadorLinhas Is Nothing Then
            delimitadorLinhas = vbCrLf
        End If
        If nullExpr Is Nothing Then
            nullExpr = ""
        End If

        ' A StringBuilder collects the text, so appending many rows does not copy the growing
        ' string at each step.
        Dim sb As New System.Text.StringBuilder()
        Dim i As Integer = 0
        For i = 0 To numLinhas - 1
            ' ItemArray lists the row's values in column order. ToString formats numbers and dates
            ' with the current culture, so the same table can render differently on machines with
            ' other regional settings.
            For Each elem In dt.Rows(i).ItemArray
                If elem Is DBNull.Value Then
                    strItem = nullExpr
                Else
                    strItem = elem.ToString()
                End If

                ' Trim also applies to nullExpr and to text columns, so leading or trailing spaces
                ' stored in the data are lost.
                sb.Append(Trim(strItem) & delimitadorColunas)
            Next
            ' Each row ends with one surplus column delimiter, which is removed here by its
            ' length, so multi-character delimiters are handled too.
            sb.Remove(sb.Length - delimitadorColunas.Length, delimitadorColunas.Length)
            ' The row delimiter follows every row, the last one included. Example: rows (1, 'A ')
            ' and (2, DBNull) with ';', '|' and '-' give '1;A|2;-|'.
            sb.Append(delimitadorLinhas)
        Next

        Return sb.ToString
    End Function
    ''' <summary>
    ''' Keeps only the characters '0' to '9' (codes 48 to 57) and drops everything else, so
    ''' '12.345.678/0001-90' gives '12345678000190'. The result stays text, so leading zeros
    ''' survive, and an input without digits gives an empty string.
    ''' </summary>
    Public Function gFunRetornaNumero(ByVal rsValor As String) As String
        Dim lsValor As String
        Dim lnCont As Long

        lsValor = ""
        For lnCont = 1 To Len(rsValor)
            If Asc(Mid(rsValor, lnCont, 1)) <= 57 And Asc(Mid(rsValor, lnCont, 1)) >= 48 Then
                lsValor = lsValor & Mid(rsValor, lnCont, 1)
            End If
        Next
        gFunRetornaNumero = lsValor
    End Function
    ''' <summary>
    ''' Makes text plain. The accented vowels listed below and the cedilla become their base
    ''' letters, line breaks, '|', '~' and ESC become spaces, other control codes below 13 are
    ''' dropped, and the result is trimmed. rsTexto has no declared type and so is Object; pass a
    ''' String, because Len on a boxed number returns its storage size, not its digit count.
    ''' </summary>
    Public Function gFunRetHTML(ByVal rsTexto) As String
        Dim lsValor As String
        Dim lnCont As Long

        lsValor = ""
        For lnCont = 1 To Len(rsTexto)
            If InStr("ÃÂÁÀ", Mid(rsTexto, lnCont, 1)) > 0 Then
                ' Each character is tested against the lists in order, and the first matching
                ' branch decides. Only the characters written in these lists are converted, so
                ' letters such as 'ñ' or 'ä' pass through unchanged.
                lsValor = lsValor & "A"
            ElseIf InStr("ãáàâ", Mid(rsTexto, lnCont, 1)) > 0 Then
                lsValor = lsValor & "a"
            ElseIf InStr("ÉÈÊ", Mid(rsTexto, lnCont, 1)) > 0 Then
                lsValor = lsValor & "E"
            ElseIf InStr("éèê", Mid(rsTexto, lnCont, 1)) > 0 Then
                lsValor = lsValor & "e"
            ElseIf InStr("ÍÌÎ", Mid(rsTexto, lnCont, 1)) > 0 Then
                lsValor = lsValor & "I"
            ElseIf InStr("íìî", Mid(rsTexto, lnCont, 1)) > 0 Then
                lsValor = lsValor & "i"
            ElseIf InStr("ÓÒÔÕ", Mid(rsTexto, lnCont, 1)) > 0 Then
                lsValor = lsValor & "O"
            ElseIf InStr("óòõô", Mid(rsTexto, lnCont, 1)) > 0 Then
                lsValor = lsValor & "o"
            ElseIf InStr("ÚÙÛÜ", Mid(rsTexto, lnCont, 1)) > 0 Then
                lsValor = lsValor & "U"
            ElseIf InStr("úùûü", Mid(rsTexto, lnCont, 1)) > 0 Then
                lsValor = lsValor & "u"
            ElseIf Mid(rsTexto, lnCont, 1) = "Ç" Then
                lsValor = lsValor & "C"
            ElseIf Mid(rsTexto, lnCont, 1) = "ç" Then
                lsValor = lsValor & "c"
            ElseIf Asc(Mid(rsTexto, lnCont, 1)) = 124 Then
                ' Code 124 is '|'. It becomes a space rather than being removed, so the words it
                ' separated stay apart.
                lsValor = lsValor & " "
            ElseIf Asc(Mid(rsTexto, lnCont, 1)) = 13 Then
                ' Carriage return (13) and line feed (10) each become a space, so a CR LF line
                ' break turns into two spaces inside the text. Only spaces at either end are
                ' removed by the final Trim.
                lsValor = lsValor & " "
            ElseIf Asc(Mid(rsTexto, lnCont, 1)) = 10 Then
                lsValor = lsValor & " "
            ElseIf Asc(Mid(rsTexto, lnCont, 1)) = 27 Then
                ' ESC (27) is above 12, so the catch-all test further down would not see it; this
                ' branch turns it into a space.
                lsValor = lsValor & " "
            ElseIf Asc(Mid(rsTexto, lnCont, 1)) = 3 Then
                ' Codes 3 and 4 are removed outright, like the other low control codes handled
                ' further down.
                lsValor = lsValor & ""
            ElseIf Asc(Mid(rsTexto, lnCont, 1)) = 4 Then
                lsValor = lsValor & ""
            ElseIf Asc(Mid(rsTexto, lnCont, 1)) = 126 Then
                ' Code 126 is '~', which is turned into a space.
                lsValor = lsValor & " "
            ElseIf Asc(Mid(rsTexto, lnCont, 1)) < 13 Then
                ' Catches the remaining codes 0 to 12, including tab (9), and drops them. This
                ' test must come after the test for 10; otherwise line feeds would be dropped
                ' instead of becoming spaces.
                lsValor = lsValor & ""
            Else
                ' Everything else is copied unchanged, including digits, punctuation other than
                ' '|' and '~', and unlisted accented letters.
                lsValor = lsValor & Mid(rsTexto, lnCont, 1)
            End If
        Next
        For lnCont = 1 To Len(lsValor)
            If (Asc(Mid(lsValor, lnCont, 1)) < 48 Or Asc(Mid(lsValor, lnCont, 1)) > 122) And Asc(Mid(lsValor, lnCont, 1)) <> 32 And Asc(Mid(lsValor, lnCont, 1)) <> 45 And Asc(Mid(lsValor, lnCont, 1)) <> 46 And Asc(Mid(lsValor, lnCont, 1)) <> 44 And Asc(Mid(lsValor, lnCont, 1)) <> 47 And Asc(Mid(lsValor, lnCont, 1)) <> 42 Then
                lsValor = lsValor & ""
            End If
        Next
        ' Example: 'Ação|Teste' followed by CR LF gives 'Acao Teste'. 'ç' and 'ã' map to 'c' and
        ' 'a', '|' becomes a space, and the two trailing spaces from CR LF are trimmed.
        gFunRetHTML = Trim(lsValor)
    End Function
    ''' <summary>
    ''' Strips only control codes 3 and 4 and trims the ends, keeping the accents, line breaks and
    ''' '|' that gFunRetHTML would change. Example: 'Obs' &amp; Chr(3) &amp; ' pago ' gives 'Obs
    ''' pago'. rsTexto is an untyped Object, so it should receive a String for Len to count
    ''' characters.
    ''' </summary>
    Public Function gFunTrataObs(ByVal rsTexto) As String
        Dim lsValor As String
        Dim lnCont As Long

        lsValor = ""
        For lnCont = 1 To Len(rsTexto)
            If Asc(Mid(rsTexto, lnCont, 1)) = 3 Then
                lsValor = lsValor & ""
            ElseIf Asc(Mid(rsTexto, lnCont, 1)) = 4 Then
                lsValor = lsValor & ""
            Else
                lsValor = lsValor & Mid(rsTexto, lnCont, 1)
            End If
        Next
        gFunTrataObs = Trim(lsValor)
    End Function
    Public Function gFunFormataCGCCPF(ByVal vCodCpfCnpj As String) As String 'Inclui pontuação no CNPJ/CPF
        ' Blank or all-space input returns an empty string instead of a mask of bare punctuation.
        If Trim(vCodCpfCnpj) = "" Then
            gFunFormataCGCCPF = ""
        Else
            ' The trimmed length picks the mask. Up to 11 characters is formatted in groups
            ' 3.3.3-2, so '12345678901' gives '123.456.789-01'. The input must be digits only, and
            ' shorter input is not padded, so '123' gives '123..-'.
            If Len(Trim(vCodCpfCnpj)) <= 11 Then
                gFunFormataCGCCPF = Mid(vCodCpfCnpj, 1, 3) & "." & Mid(vCodCpfCnpj, 4, 3) & "." & Mid(vCodCpfCnpj, 7, 3) & "-" & Mid(vCodCpfCnpj, 10, 2)
            Else
                ' Longer input is formatted in groups 2.3.3/4-2, so '12345678000190' gives
                ' '12.345.678/0001-90'. Mid reads the untrimmed argument, so it must arrive
                ' without surrounding spaces for the groups to line up.
                gFunFormataCGCCPF = Mid(vCodCpfCnpj, 1, 2) & "." & Mid(vCodCpfCnpj, 3, 3) & "." & Mid(vCodCpfCnpj, 6, 3) & "/" & Mid(vCodCpfCnpj, 9, 4) & "-" & Mid(vCodCpfCnpj, 13, 2)
            End If
        End If
    End Function
    ''' <summary>
    ''' Turns a directory path into a single registry key name with no backslashes. gFunPegaRegistro
    ''' and gFunGravaRegistro use it so that each working folder gets its own settings key. Example:
    ''' 'C:\Program Files\App\Bin' gives 'Program filesAppBin'.
    ''' </summary>
    Public Function gFunGetPath(ByVal vPath As String) As String
        If Trim(vPath) = "" Then
            ' A blank path maps to the fixed name 'tmp', so all calls with no path share one key.
            gFunGetPath = "tmp"
            Exit Function
        End If

        ' Forward slashes are turned into backslashes first, so both separator styles produce the
        ' same key.
        vPath = Replace(vPath, "/", "\")
        If InStr(vPath, ":") > 0 Then
            ' Everything up to the first ':' is dropped, so the drive letter does not appear, and
            ' folders with the same path on different drives share a key.
            vPath = Mid(vPath, InStr(vPath, ":") + 1)
        ElseIf Mid(vPath, 1, 2) = "\\" Then
            ' A UNC path loses its leading '\\', so the server name starts the key. A path with
            ' neither a drive nor a UNC prefix is kept as is.
            vPath = Mid(vPath, 3)
        End If
        ' Lowercasing first makes the key independent of how the directory's letter case was
        ' reported; only the characters right after separators are raised again below.
        vPath = LCase(vPath)

        Do While InStr(vPath, "\") > 0
            ' Each pass removes the first backslash and uppercases the character after it, so the
            ' loop ends after as many passes as there are backslashes. Tracing '\program
            ' files\app\bin': 'Program files\app\bin', then 'Program filesApp\bin', then 'Program
            ' filesAppBin'. Spaces are kept, and a trailing backslash simply disappears.
            vPath = Mid(vPath, 1, InStr(vPath, "\") - 1) & UCase(Mid(vPath, InStr(vPath, "\") + 1, 1)) & Mid(vPath, InStr(vPath, "\") + 2)
        Loop
        gFunGetPath = vPath
    End Function
    ''' <summary>
    ''' Reads a string setting for the current working folder, optionally per vSeqEmp. It falls back
    ''' first to the shared root key, then to vDefault, and writes whatever it settles on into the
    ''' per-folder key so the next read finds it there directly.
    ''' </summary>
    Public Function gFunPegaRegistro(ByVal vChave As String, ByVal vDefault As String, Optional ByVal vSeqEmp As Integer = 1) As String
        Dim lsValor As String
        Dim lsPath As String

        ' The key depends on Environment.CurrentDirectory at call time. If the working directory
        ' changes while the program runs, later reads and writes go to a different key.
        lsPath = gFunGetPath(Environment.CurrentDirectory)
        '//Key do registro para parametros fixo por estação
        If vSeqEmp > 1 Then
            ' A vSeqEmp of 2 or more adds a three-digit subkey: 2 gives '...\002' and 15 gives
            ' '...\015'. A value of 1 (the default) or lower uses the folder key itself, so those
            ' share settings.
            Dim sContador As String = ""
            sContador = Format(vSeqEmp, "000")
            lsPath = lsPath + "\" + sContador
        End If
        ' Registry.GetValue returns Nothing when the key itself does not exist, and the given
        ' default '' when only the value is missing. VB string comparison treats Nothing as equal
        ' to '', so both cases fall through the test below. A value stored as '' also counts as
        ' missing, so an empty setting cannot persist: the next read replaces it.
        lsValor = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\TorleTec\" & lsPath, vChave, "")
        If lsValor = "" Then
            ' The second lookup goes to the root key shared by all folders.
            lsValor = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\TorleTec", vChave, "")
            If lsValor = "" Then
                ' When neither level has a value, vDefault is returned and also stored in the
                ' per-folder key.
                lsValor = vDefault
                '//Key do registro para parametros fixo por estação
                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\TorleTec\" & lsPath, vChave, vDefault)
            Else
                ' A value found at the root is copied into the per-folder key before the root
                ' value is blanked.
                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\TorleTec\" & lsPath, vChave, lsValor)
            End If
            ' This runs whenever the per-folder value was empty. A value found at the root level
            ' moves to the per-folder key above, and the root-level value is overwritten with "".
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\TorleTec", vChave, "")

            ' Both fallback paths return the value they have just stored in the per-folder key.
            gFunPegaRegistro = lsValor
        Else
            ' A per-folder hit is returned directly, with no registry writes.
            gFunPegaRegistro = lsValor
        End If
    End Function

    ''' <summary>
    ''' Stores a string setting in the per-folder key that gFunPegaRegistro reads first; it never
    ''' touches the root key. The key is derived exactly as in gFunPegaRegistro, so a value is only
    ''' read back with the same working directory and vSeqEmp. Writing '' makes the next
    ''' gFunPegaRegistro call treat the setting as missing and store vDefault.
    ''' </summary>
    Public Sub gFunGravaRegistro(ByVal vChave As String, ByVal vValor As String, Optional ByVal vSeqEmp As Integer = 1)
        Dim lsPath As String

        lsPath = gFunGetPath(Environment.CurrentDirectory)
        '//Key do registro para parametros fixo por estação
        If vSeqEmp > 1 Then
            ' This follows the same subkey rule as gFunPegaRegistro: 2 or more adds '\' and three
            ' digits, and 1 writes to the folder key itself.
            Dim sContador As String = ""
            sContador = Format(vSeqEmp, "000")
            lsPath = lsPath + "\" + sContador
        End If
        ' Registry.SetValue creates the key path if it does not exist and stores the value as a
        ' string.
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\TorleTec\" & lsPath, vChave, vValor)
    End Sub
    ''' <summary>
    ''' Returns the part of a path before its last '\', '/' or ':', without that separator.
    ''' Examples: 'C:\dados\nota.xml' gives 'C:\dados', and 'C:nota.xml' gives 'C'. A name with no
    ''' separator gives an empty string.
    ''' </summary>
    Public Function gFunGetPathName(ByVal vFile As String) As String
        Dim liCont As Long
        vFile = Trim(vFile)
        ' This pre-check guarantees that the backward scan below finds a separator, so the result
        ' is always assigned inside the loop.
        If InStr(vFile, "\") > 0 Or InStr(vFile, ":") > 0 Or InStr(vFile, "/") > 0 Then
            For liCont = Len(vFile) To 1 Step -1
                If Mid(vFile, liCont, 1) = "\" Or Mid(vFile, liCont, 1) = ":" Or Mid(vFile, liCont, 1) = "/" Then
                    ' The first separator met from the end is the last one in the string. A
                    ' trailing separator therefore yields the path without it, so 'C:\dados\'
                    ' gives 'C:\dados'.
                    gFunGetPathName = Mid(vFile, 1, liCont - 1)
                    Exit For
                End If
            Next
        Else
            gFunGetPathName = ""
        End If
    End Function
    ''' <summary>
    ''' Returns the endpoint address in gsDataService for the given environment, state code, layout
    ''' version and service name, or an empty string when no row matches. It finds the address by
    ''' scanning the rows in order.
    ''' </summary>
    Public Function gFunProcuraService(ByVal vAmb As String, ByVal vUF As String, ByVal vVersao As String, ByVal vService As String) As String
        Dim liCont As Integer = 0
        ' For a two-dimensional array, UBound with no dimension argument gives the upper bound of
        ' the first dimension, 418, so all 419 rows are visited.
        For liCont = 0 To UBound(gsDataService)
            ' All four keys must equal the table text exactly: version '2.00', not '2' or '2.0',
            ' and service names such as 'NfeConsultaProtocolo' as spelled in column 3.
            ' Shared-service codes such as 'SVRS' or 'SCAN' go in vUF, just as two-letter states
            ' do.
            If vAmb = gsDataService(liCont, 0) And vUF = gsDataService(liCont, 1) And gsDataService(liCont, 2) = vVersao And vService = gsDataService(liCont, 3) Then
                ' The first match returns at once. Where a combination appears twice, as the '2',
                ' 'MT', '2.00', 'NfeStatusServico' row does, the earlier row decides.
                gFunProcuraService = gsDataService(liCont, 4)
                Exit Function
            End If
        Next
        ' Example of no match: ('1', 'PR', '2.00', 'RecepcaoEvento') has no row and returns ''.
        gFunProcuraService = ""
    End Function

    ''' <summary>
    ''' Returns the first direct child of vIde whose Name equals vNome, or Nothing. Grandchildren
    ''' are not searched, and Name includes any namespace prefix, so 'nNF' does not match 'nfe:nNF'.
    ''' vIde must not be Nothing, since its ChildNodes is read immediately.
    ''' </summary>
    Public Function gFunRetXML(ByVal vIde As Xml.XmlNode, ByVal vNome As String) As XmlNode
        Dim liCont As Integer = 0
        ' ChildNodes also holds text and comment nodes, whose names such as '#text' never equal an
        ' element name, so they are passed over. Example: for an ide element holding cUF and nNF
        ' children, vNome 'nNF' returns the nNF element, while asking ide's parent for 'nNF'
        ' returns Nothing.
        For liCont = 0 To vIde.ChildNodes.Count - 1
            If vIde.ChildNodes(liCont).Name = vNome Then
                gFunRetXML = vIde.ChildNodes(liCont)
                Exit Function
            End If
        Next
        gFunRetXML = Nothing
    End Function
    ''' <summary>
    ''' Uses the same direct-child search as gFunRetXML but returns the child's InnerText, which
    ''' joins the text of all its descendants. Example: 'nNF' under an ide element whose nNF child
    ''' holds 1 gives '1'.
    ''' </summary>
    Public Function gFunRetText(ByVal vIde As Xml.XmlNode, ByVal vNome As String) As String
        Dim liCont As Integer = 0
        For liCont = 0 To vIde.ChildNodes.Count - 1
            If vIde.ChildNodes(liCont).Name = vNome Then
                gFunRetText = vIde.ChildNodes(liCont).InnerText
                Exit Function
            End If
        Next
        ' A missing child and an empty child both give '', so a caller that must tell them apart
        ' needs gFunRetXML and a test for Nothing.
        gFunRetText = ""
    End Function
End Module
