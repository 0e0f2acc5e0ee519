' Reads, saves, creates and deletes ReducaoZBO records through a data-access object obtained from
' FabricaDeDados, turning each row of the IDataReader it returns into a ReducaoZBO whose
' properties come straight from the row's columns. Each public method opens the shared
' BancoDeDados connection, asks _acessoPermitido whether the operation is allowed, does its work
' and closes the connection in a Finally block. The Friend methods _consultar and _obter do the
' same reads without opening or closing the connection, for callers that already hold it open.
' Saves and deletes of whole lists, and of single objects, run inside a TransactionScope created
' with RequiresNew, imported from System.Transactions, and are marked complete only after every
' item has been processed. The BancoDeDados instance and the user are fixed when the object is
' built and are handed to every ReducaoZBO this class creates or writes.
Imports System.Transactions

''' <summary>
''' One instance is bound to one BancoDeDados and one user for its whole life; every method below
''' reaches them through the BDados and usuarioVO properties, so replacing the connection means
''' building a new ReducaoZBP rather than changing state on an existing one.
''' </summary>
Public Class ReducaoZBP
    ''' <summary>
    ''' Connection wrapper shared by the DAL calls, the permission lookup and every ReducaoZBO built
    ''' or written here. It is assigned only in the constructors, and it stays Nothing when the
    ''' module constructor receives a value that none of its Case branches matches.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User record passed to Contexto._obterUsuario on every permission check; it is stored exactly
    ''' as the caller supplied it, and no method here reads or changes its contents directly.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO
    Public Event AndamentoReducaoZ(ByVal DsAndamento As String)

    Public Sub New()
        ' Every call to the parameterless constructor throws, so a ReducaoZBP can only be built by
        ' naming a module or by handing over an existing BancoDeDados; the exception carries a
        ' fixed message and no module is inspected.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ReducaoZBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a new BancoDeDados for the chosen module, always passing an empty string as the
    ''' second argument, and then stores the user. The arguments are declared ByRef but are only
    ''' read here, so the caller's variables are left as they were.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        ' Each listed module maps one-to-one to a BancoDeDados created with that same module
        ' value. A value outside these Case branches matches nothing, leaving _BDados as Nothing,
        ' and the first later call to BDados.AbrirConexao then fails with a NullReferenceException
        ' instead of a descriptive error.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.NFE
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFE, "")
            Case Comum.Enumerador.ModuloSistema.NFEPublicacao
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFEPublicacao, "")
            Case Comum.Enumerador.ModuloSistema.NFSe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFSe, "")
            Case Comum.Enumerador.ModuloSistema.NFC
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFC, "")
            Case Comum.Enumerador.ModuloSistema.NFCPublicacao
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFCPublicacao, "")
            Case Comum.Enumerador.ModuloSistema.CTE
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTE, "")
            Case Comum.Enumerador.ModuloSistema.CTePublicacao
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTePublicacao, "")
            Case Comum.Enumerador.ModuloSistema.ECF
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ECF, "")
            Case Comum.Enumerador.ModuloSistema.ECFPublicacao
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ECFPublicacao, "")
            Case Comum.Enumerador.ModuloSistema.CF_e
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CF_e, "")
            Case Comum.Enumerador.ModuloSistema.CF_ePublicacao
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CF_ePublicacao, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados that the caller already owns, so this object and the caller share one
    ''' connection. This is the pairing that _consultar and _obter rely on: the caller opens the
    ''' connection, calls those Friend methods any number of times, and closes it when done.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Read-only access to the shared connection wrapper; the methods below use this property
    ''' rather than the field, so both resolve to the same instance set by the constructor.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Read-only access to the stored user, consumed by _acessoPermitido when it asks Contexto for
    ''' the user record.
    ''' </summary>
    Public ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Returns one ReducaoZBO per row produced by the DAL's _consultar for the given filters, in
    ''' the order the reader returns them. When no row matches, the result is an empty list, never
    ''' Nothing. The defaults 0, Nothing (the Date default value) and 0 are passed to the DAL
    ''' untouched, so how an unset filter is treated is decided there.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtMovimento As Date = Nothing, Optional ByVal NoImpressora As Byte = 0) As List(Of ReducaoZBO)
        ' A new DAL object is created on every call, so no reader or query state carries over
        ' between calls.
        Dim oDAL = FabricaDeDados.FabricarReducaoZDAL()
        ' Starting the reader as Nothing lets the Finally block tell whether the DAL ever handed
        ' one back; if the permission check or the DAL call throws, there is nothing to close.
        Dim drd = CType(Nothing, IDataReader)
        Dim retornoBO = New List(Of ReducaoZBO)
        Try
            ' The connection must be open before the permission check, because _acessoPermitido
            ' loads the user through BDados.
            BDados.AbrirConexao()
            ' With the current _acessoPermitido, "Consultar" always yields True, so this branch
            ' throws only if that method is changed to refuse reads.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The reader is forward-only; each Read advances one row and returns False after the
            ' last, which ends the loop and leaves the list with exactly as many items as rows
            ' read.
            drd = oDAL._consultar(BDados, CdPessoaUsuaria, DtMovimento, NoImpressora)
            Do While drd.Read()
                ' Each object receives this instance's BDados, so its own later saves or deletes
                ' use the same connection wrapper unless it is rebound with DefinirBDados.
                Dim oBO = New ReducaoZBO(BDados)
                With oBO
                    ' Every assignment in this block has the same shape: a DBNull column becomes a
                    ' fallback value, anything else is copied as-is. IIf is an ordinary function,
                    ' so both of its value arguments are evaluated before it chooses, and it
                    ' returns Object; the result is converted to the property's type on
                    ' assignment, so Nothing becomes that type's default value, such as 0 for a
                    ' numeric or Nothing for a reference or nullable type.
                    .AlT01 = IIf(drd("Al_T01") Is DBNull.Value, Nothing, drd("Al_T01"))
                    .AlT02 = IIf(drd("Al_T02") Is DBNull.Value, Nothing, drd("Al_T02"))
                    .AlT03 = IIf(drd("Al_T03") Is DBNull.Value, Nothing, drd("Al_T03"))
                    .AlT04 = IIf(drd("Al_T04") Is DBNull.Value, Nothing, drd("Al_T04"))
                    .AlT05 = IIf(drd("Al_T05") Is DBNull.Value, Nothing, drd("Al_T05"))
                    .AlT06 = IIf(drd("Al_T06") Is DBNull.Value, Nothing, drd("Al_T06"))
                    .AlT07 = IIf(drd("Al_T07") Is DBNull.Value, Nothing, drd("Al_T07"))
                    .AlT08 = IIf(drd("Al_T08") Is DBNull.Value, Nothing, drd("Al_T08"))
                    .AlT09 = IIf(drd("Al_T09") Is DBNull.Value, Nothing, drd("Al_T09"))
                    .AlT10 = IIf(drd("Al_T10") Is DBNull.Value, Nothing, drd("Al_T10"))
                    .AlT11 = IIf(drd("Al_T11") Is DBNull.Value, Nothing, drd("Al_T11"))
                    .AlT12 = IIf(drd("Al_T12") Is DBNull.Value, Nothing, drd("Al_T12"))
                    .AlT13 = IIf(drd("Al_T13") Is DBNull.Value, Nothing, drd("Al_T13"))
                    .AlT14 = IIf(drd("Al_T14") Is DBNull.Value, Nothing, drd("Al_T14"))
                    .AlT15 = IIf(drd("Al_T15") Is DBNull.Value, Nothing, drd("Al_T15"))
                    .AlT16 = IIf(drd("Al_T16") Is DBNull.Value, Nothing, drd("Al_T16"))
                    .AlT17 = IIf(drd("Al_T17") Is DBNull.Value, Nothing, drd("Al_T17"))
                    .AlT18 = IIf(drd("Al_T18") Is DBNull.Value, Nothing, drd("Al_T18"))
                    .AlT19 = IIf(drd("Al_T19") Is DBNull.Value, Nothing, drd("Al_T19"))
                    .AlT20 = IIf(drd("Al_T20") Is DBNull.Value, Nothing, drd("Al_T20"))
                    ' Text columns fall back to String.Empty, so a caller reading these properties
                    ' gets an empty string rather than Nothing when the database holds NULL.
                    .CdIEstadualEmpresaUsuariaECF = IIf(drd("Cd_IEstadualEmpresaUsuariaECF") Is DBNull.Value, String.Empty, drd("Cd_IEstadualEmpresaUsuariaECF"))
                    ' Integer-like columns fall back to 0, so after mapping a NULL in the database
                    ' and a stored 0 look identical to the caller.
                    .CdPessoaUsuaria = IIf(drd("Cd_PessoaUsuaria") Is DBNull.Value, 0, drd("Cd_PessoaUsuaria"))
                    .DsContadorEspecificoOperacoesNaoFiscais = IIf(drd("Ds_ContadorEspecificoOperacoesNaoFiscais") Is DBNull.Value, String.Empty, drd("Ds_ContadorEspecificoOperacoesNaoFiscais"))
                    .DsContadorEspecificoRelatoriosGerenciais = IIf(drd("Ds_ContadorEspecificoRelatoriosGerenciais") Is DBNull.Value, String.Empty, drd("Ds_ContadorEspecificoRelatoriosGerenciais"))
                    .DsLetraIndicativaMemoriaAdicional = IIf(drd("Ds_LetraIndicativaMemoriaAdicional") Is DBNull.Value, String.Empty, drd("Ds_LetraIndicativaMemoriaAdicional"))
                    .DsMarcaECF = IIf(drd("Ds_MarcaECF") Is DBNull.Value, String.Empty, drd("Ds_MarcaECF"))
                    .DsModeloECF = IIf(drd("Ds_ModeloECF") Is DBNull.Value, String.Empty, drd("Ds_ModeloECF"))
                    .DsTipoECF = IIf(drd("Ds_TipoECF") Is DBNull.Value, String.Empty, drd("Ds_TipoECF"))
                    .DsTotalizadoresParciaisNaoSujeitosAoICMS = IIf(drd("Ds_TotalizadoresParciaisNaoSujeitosAoICMS") Is DBNull.Value, String.Empty, drd("Ds_TotalizadoresParciaisNaoSujeitosAoICMS"))
                    .DsVersaoSoftwareBasicoECF = IIf(drd("Ds_VersaoSoftwareBasicoECF") Is DBNull.Value, String.Empty, drd("Ds_VersaoSoftwareBasicoECF"))
                    ' Date columns fall back to Nothing; if the property is a plain Date, that
                    ' becomes Date.MinValue, 01/01/0001 00:00:00, which callers must test for to
                    ' detect a missing date.
                    .DtEmissaoReducaoZ = IIf(drd("Dt_EmissaoReducaoZ") Is DBNull.Value, Nothing, drd("Dt_EmissaoReducaoZ"))
                    .DtInstalacaoSoftwareECF = IIf(drd("Dt_InstalacaoSoftwareECF") Is DBNull.Value, Nothing, drd("Dt_InstalacaoSoftwareECF"))
                    .DtMovimento = IIf(drd("Dt_Movimento") Is DBNull.Value, Nothing, drd("Dt_Movimento"))
                    ' Flag columns fall back to False, so a NULL flag reads the same as an
                    ' explicit False.
                    .IcPermiteDescontoISS = IIf(drd("Ic_PermiteDescontoISS") Is DBNull.Value, False, drd("Ic_PermiteDescontoISS"))
                    .IcSincronizado = IIf(drd("Ic_Sincronizado") Is DBNull.Value, False, drd("Ic_Sincronizado"))
                    ' NoCheckSum is assigned here from No_Checksum and again at the end of this
                    ' block from No_CheckSum; the later assignment overwrites this one, so the
                    ' value the object keeps is whatever the reader returns for the last name.
                    .NoCheckSum = IIf(drd("No_Checksum") Is DBNull.Value, 0, drd("No_Checksum"))
                    .NoCnpjEmpresaUsuariaECF = IIf(drd("No_CnpjEmpresaUsuariaECF") Is DBNull.Value, String.Empty, drd("No_CnpjEmpresaUsuariaECF"))
                    .NoContadorComprovantesDebitoOuCredito = IIf(drd("No_ContadorComprovantesDebitoOuCredito") Is DBNull.Value, 0, drd("No_ContadorComprovantesDebitoOuCredito"))
                    .NoContadorComprovantesDebitoOuCreditoCancelados = IIf(drd("No_ContadorComprovantesDebitoOuCreditoCancelados") Is DBNull.Value, 0, drd("No_ContadorComprovantesDebitoOuCreditoCancelados"))
                    .NoContadorComprovantesDeDebitoOuCreditoNaoEmitidos = IIf(drd("No_ContadorComprovantesDeDebitoOuCreditoNaoEmitidos") Is DBNull.Value, 0, drd("No_ContadorComprovantesDeDebitoOuCreditoNaoEmitidos"))
                    .NoContadorCupomFiscal = IIf(drd("No_ContadorCupomFiscal") Is DBNull.Value, 0, drd("No_ContadorCupomFiscal"))
                    .NoContadorCupomFiscalCancelado = IIf(drd("No_ContadorCupomFiscalCancelado") Is DBNull.Value, 0, drd("No_ContadorCupomFiscalCancelado"))
                    .NoContadorFitaDetalheEmitida = IIf(drd("No_ContadorFitaDetalheEmitida") Is DBNull.Value, 0, drd("No_ContadorFitaDetalheEmitida"))
                    .NoContadorGeralOperacoesNaoFiscais = IIf(drd("No_ContadorGeralOperacoesNaoFiscais") Is DBNull.Value, 0, drd("No_ContadorGeralOperacoesNaoFiscais"))
                    .NoContadorGeralRelatorioGerencial = IIf(drd("No_ContadorGeralRelatorioGerencial") Is DBNull.Value, 0, drd("No_ContadorGeralRelatorioGerencial"))
                    .NoContadorOperacaoNaoFiscalCancelada = IIf(drd("No_ContadorOperacaoNaoFiscalCancelada") Is DBNull.Value, 0, drd("No_ContadorOperacaoNaoFiscalCancelada"))
                    ' Counter columns such as this one share the 0 fallback, so a row whose
                    ' counters were never filled in shows zero counts rather than an error.
                    .NoContadorReducaoZ = IIf(drd("No_ContadorReducaoZ") Is DBNull.Value, 0, drd("No_ContadorReducaoZ"))
                    .NoContadorReinicioDeOperacao = IIf(drd("No_ContadorReinicioDeOperacao") Is DBNull.Value, 0, drd("No_ContadorReinicioDeOperacao"))
                    .NoImpressora = IIf(drd("No_Impressora") Is DBNull.Value, 0, drd("No_Impressora"))
                    .NoModoEmissaoReducaoZ = IIf(drd("No_ModoEmissaoReducaoZ") Is DBNull.Value, 0, drd("No_ModoEmissaoReducaoZ"))
                    .NoOrdemUsuario = IIf(drd("No_OrdemUsuario") Is DBNull.Value, 0, drd("No_OrdemUsuario"))
                    .NoSerie = IIf(drd("No_Serie") Is DBNull.Value, String.Empty, drd("No_Serie"))
                    .QtContOperacoes = IIf(drd("Qt_ContOperacoes") Is DBNull.Value, 0, drd("Qt_ContOperacoes"))
                    .QtContReducoes = IIf(drd("Qt_ContReducoes") Is DBNull.Value, 0, drd("Qt_ContReducoes"))
                    ' The twenty Tp columns fall back to 0, while the matching Al and Vl columns
                    ' above and below fall back to Nothing; the two groups therefore differ in
                    ' what an unfilled position turns into.
                    .TpT01 = IIf(drd("Tp_T01") Is DBNull.Value, 0, drd("Tp_T01"))
                    .TpT02 = IIf(drd("Tp_T02") Is DBNull.Value, 0, drd("Tp_T02"))
                    .TpT03 = IIf(drd("Tp_T03") Is DBNull.Value, 0, drd("Tp_T03"))
                    .TpT04 = IIf(drd("Tp_T04") Is DBNull.Value, 0, drd("Tp_T04"))
                    .TpT05 = IIf(drd("Tp_T05") Is DBNull.Value, 0, drd("Tp_T05"))
                    .TpT06 = IIf(drd("Tp_T06") Is DBNull.Value, 0, drd("Tp_T06"))
                    .TpT07 = IIf(drd("Tp_T07") Is DBNull.Value, 0, drd("Tp_T07"))
                    .TpT08 = IIf(drd("Tp_T08") Is DBNull.Value, 0, drd("Tp_T08"))
                    .TpT09 = IIf(drd("Tp_T09") Is DBNull.Value, 0, drd("Tp_T09"))
                    .TpT10 = IIf(drd("Tp_T10") Is DBNull.Value, 0, drd("Tp_T10"))
                    .TpT11 = IIf(drd("Tp_T11") Is DBNull.Value, 0, drd("Tp_T11"))
                    .TpT12 = IIf(drd("Tp_T12") Is DBNull.Value, 0, drd("Tp_T12"))
                    .TpT13 = IIf(drd("Tp_T13") Is DBNull.Value, 0, drd("Tp_T13"))
                    .TpT14 = IIf(drd("Tp_T14") Is DBNull.Value, 0, drd("Tp_T14"))
                    .TpT15 = IIf(drd("Tp_T15") Is DBNull.Value, 0, drd("Tp_T15"))
                    .TpT16 = IIf(drd("Tp_T16") Is DBNull.Value, 0, drd("Tp_T16"))
                    .TpT17 = IIf(drd("Tp_T17") Is DBNull.Value, 0, drd("Tp_T17"))
                    .TpT18 = IIf(drd("Tp_T18") Is DBNull.Value, 0, drd("Tp_T18"))
                    .TpT19 = IIf(drd("Tp_T19") Is DBNull.Value, 0, drd("Tp_T19"))
                    .TpT20 = IIf(drd("Tp_T20") Is DBNull.Value, 0, drd("Tp_T20"))
                    ' Value columns fall back to Nothing rather than to an explicit 0; for a
                    ' numeric, non-nullable property the converted result is still 0, while a
                    ' nullable property keeps Nothing.
                    .VlAcrescimosICMS = IIf(drd("Vl_AcrescimosICMS") Is DBNull.Value, Nothing, drd("Vl_AcrescimosICMS"))
                    .VlAcrescimosISS = IIf(drd("Vl_AcrescimosISS") Is DBNull.Value, Nothing, drd("Vl_AcrescimosISS"))
                    .VlCancelamentosICMS = IIf(drd("Vl_CancelamentosICMS") Is DBNull.Value, Nothing, drd("Vl_CancelamentosICMS"))
                    .VlCancelamentosISS = IIf(drd("Vl_CancelamentosISS") Is DBNull.Value, Nothing, drd("Vl_CancelamentosISS"))
                    .VlDescontosICMS = IIf(drd("Vl_DescontosICMS") Is DBNull.Value, Nothing, drd("Vl_DescontosICMS"))
                    .VlDescontosISS = IIf(drd("Vl_DescontosISS") Is DBNull.Value, Nothing, drd("Vl_DescontosISS"))
                    .VlGTotalFinal = IIf(drd("Vl_GTotalFinal") Is DBNull.Value, Nothing, drd("Vl_GTotalFinal"))
                    .VlIsentasICMS = IIf(drd("Vl_IsentasICMS") Is DBNull.Value, Nothing, drd("Vl_IsentasICMS"))
                    .VlIsentasISS = IIf(drd("Vl_IsentasISS") Is DBNull.Value, Nothing, drd("Vl_IsentasISS"))
                    .VlNaoIncidenciaICMS = IIf(drd("Vl_NaoIncidenciaICMS") Is DBNull.Value, Nothing, drd("Vl_NaoIncidenciaICMS"))
                    .VlNaoIncidenciaISS = IIf(drd("Vl_NaoIncidenciaISS") Is DBNull.Value, Nothing, drd("Vl_NaoIncidenciaISS"))
                    .VlSubTribICMS = IIf(drd("Vl_SubTribICMS") Is DBNull.Value, Nothing, drd("Vl_SubTribICMS"))
                    .VlSubTribISS = IIf(drd("Vl_SubTribISS") Is DBNull.Value, Nothing, drd("Vl_SubTribISS"))
                    ' Positions 01 to 20 are mapped one column per property with the same suffix,
                    ' so adding a position means adding a column here and in the three other
                    ' mapping blocks of this class.
                    .VlT01 = IIf(drd("Vl_T01") Is DBNull.Value, Nothing, drd("Vl_T01"))
                    .VlT02 = IIf(drd("Vl_T02") Is DBNull.Value, Nothing, drd("Vl_T02"))
                    .VlT03 = IIf(drd("Vl_T03") Is DBNull.Value, Nothing, drd("Vl_T03"))
                    .VlT04 = IIf(drd("Vl_T04") Is DBNull.Value, Nothing, drd("Vl_T04"))
                    .VlT05 = IIf(drd("Vl_T05") Is DBNull.Value, Nothing, drd("Vl_T05"))
                    .VlT06 = IIf(drd("Vl_T06") Is DBNull.Value, Nothing, drd("Vl_T06"))
                    .VlT07 = IIf(drd("Vl_T07") Is DBNull.Value, Nothing, drd("Vl_T07"))
                    .VlT08 = IIf(drd("Vl_T08") Is DBNull.Value, Nothing, drd("Vl_T08"))
                    .VlT09 = IIf(drd("Vl_T09") Is DBNull.Value, Nothing, drd("Vl_T09"))
                    .VlT10 = IIf(drd("Vl_T10") Is DBNull.Value, Nothing, drd("Vl_T10"))
                    .VlT11 = IIf(drd("Vl_T11") Is DBNull.Value, Nothing, drd("Vl_T11"))
                    .VlT12 = IIf(drd("Vl_T12") Is DBNull.Value, Nothing, drd("Vl_T12"))
                    .VlT13 = IIf(drd("Vl_T13") Is DBNull.Value, Nothing, drd("Vl_T13"))
                    .VlT14 = IIf(drd("Vl_T14") Is DBNull.Value, Nothing, drd("Vl_T14"))
                    .VlT15 = IIf(drd("Vl_T15") Is DBNull.Value, Nothing, drd("Vl_T15"))
                    .VlT16 = IIf(drd("Vl_T16") Is DBNull.Value, Nothing, drd("Vl_T16"))
                    .VlT17 = IIf(drd("Vl_T17") Is DBNull.Value, Nothing, drd("Vl_T17"))
                    .VlT18 = IIf(drd("Vl_T18") Is DBNull.Value, Nothing, drd("Vl_T18"))
                    .VlT19 = IIf(drd("Vl_T19") Is DBNull.Value, Nothing, drd("Vl_T19"))
                    .VlT20 = IIf(drd("Vl_T20") Is DBNull.Value, Nothing, drd("Vl_T20"))
                    .VlTotalizadorAcrescimosNaoFiscais = IIf(drd("Vl_TotalizadorAcrescimosNaoFiscais") Is DBNull.Value, Nothing, drd("Vl_TotalizadorAcrescimosNaoFiscais"))
                    .VlTotalizadorCancelamentosNaoFiscais = IIf(drd("Vl_TotalizadorCancelamentosNaoFiscais") Is DBNull.Value, Nothing, drd("Vl_TotalizadorCancelamentosNaoFiscais"))
                    .VlTotalizadorDescontosNaoFiscais = IIf(drd("Vl_TotalizadorDescontosNaoFiscais") Is DBNull.Value, Nothing, drd("Vl_TotalizadorDescontosNaoFiscais"))
                    .VlTotalizadorSangria = IIf(drd("Vl_TotalizadorSangria") Is DBNull.Value, Nothing, drd("Vl_TotalizadorSangria"))
                    .VlTotalizadorSuprimento = IIf(drd("Vl_TotalizadorSuprimento") Is DBNull.Value, Nothing, drd("Vl_TotalizadorSuprimento"))
                    ' Only positions 17 to 20 carry a Ds text column in this mapping; positions 01
                    ' to 16 have Al, Tp and Vl values but no matching text property is filled.
                    .DsT17 = IIf(drd("Ds_T17") Is DBNull.Value, String.Empty, drd("Ds_T17"))
                    .DsT18 = IIf(drd("Ds_T18") Is DBNull.Value, String.Empty, drd("Ds_T18"))
                    .DsT19 = IIf(drd("Ds_T19") Is DBNull.Value, String.Empty, drd("Ds_T19"))
                    .DsT20 = IIf(drd("Ds_T20") Is DBNull.Value, String.Empty, drd("Ds_T20"))
                    .NoCheckSum = IIf(drd("No_CheckSum") Is DBNull.Value, 0, drd("No_CheckSum"))
                End With
                ' The object is added only after all of its properties are set, so an exception
                ' partway through a row leaves that row out of the list, and the whole list is
                ' lost because the exception propagates.
                retornoBO.Add(oBO)
            Loop
        Catch ex As Exception
            ' Rethrows whatever was caught, including the permission exception; the Finally block
            ' still runs before the exception leaves the method.
            Throw ex
        Finally
            ' Runs on success and on failure alike: the connection is closed, and the reader is
            ' closed if the DAL returned one.
            BDados.FecharConexao()
            If drd IsNot Nothing Then
                drd.Close()
            End If
        End Try
        ' Reached only when no exception occurred; the list may be empty but is never Nothing.
        Return retornoBO
    End Function

    ''' <summary>
    ''' Returns the first row the DAL's _obter produces for the given user, movement date and
    ''' printer, or Nothing when the reader has no row at all.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef DtMovimento As Date, ByRef NoImpressora As Byte) As ReducaoZBO
        ' And evaluates all three comparisons and throws only when every one is empty. Example:
        ' CdPessoaUsuaria = 0, the default Date and NoImpressora = 3 passes the guard and reaches
        ' the DAL with only the printer set; 0, the default Date and 0 throws before the
        ' connection is opened.
        If CdPessoaUsuaria = 0 And DtMovimento = Nothing And NoImpressora = 0 Then
            Throw New Exception("Erro na consulta da ReducaoZ, não foi informado o código para pesquisa")
        End If
        Dim oDAL = FabricaDeDados.FabricarReducaoZDAL()
        Dim drd As IDataReader = Nothing
        ' Stays Nothing when Read finds no row, and that Nothing is what the method returns.
        Dim oBO As ReducaoZBO = Nothing
        Try
            ' Opened after the argument guard, so a rejected call never touches the connection.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The arguments are passed on ByRef; whatever the DAL does with them is visible to the
            ' caller's variables.
            drd = oDAL._obter(BDados, CdPessoaUsuaria, DtMovimento, NoImpressora)
            ' An If rather than a loop: only the first row is mapped, and any further rows are
            ' discarded when the reader is closed.
            If drd.Read() Then
                oBO = New ReducaoZBO(BDados)
                With oBO
                    ' This block repeats the column-to-property mapping used by Consultar, so the
                    ' four mapping blocks in this class must be kept in step for every read method
                    ' to return objects of the same shape.
                    .AlT01 = IIf(drd("Al_T01") Is DBNull.Value, Nothing, drd("Al_T01"))
                    .AlT02 = IIf(drd("Al_T02") Is DBNull.Value, Nothing, drd("Al_T02"))
                    .AlT03 = IIf(drd("Al_T03") Is DBNull.Value, Nothing, drd("Al_T03"))
                    .AlT04 = IIf(drd("Al_T04") Is DBNull.Value, Nothing, drd("Al_T04"))
                    .AlT05 = IIf(drd("Al_T05") Is DBNull.Value, Nothing, drd("Al_T05"))
                    .AlT06 = IIf(drd("Al_T06") Is DBNull.Value, Nothing, drd("Al_T06"))
                    .AlT07 = IIf(drd("Al_T07") Is DBNull.Value, Nothing, drd("Al_T07"))
                    .AlT08 = IIf(drd("Al_T08") Is DBNull.Value, Nothing, drd("Al_T08"))
                    .AlT09 = IIf(drd("Al_T09") Is DBNull.Value, Nothing, drd("Al_T09"))
                    .AlT10 = IIf(drd("Al_T10") Is DBNull.Value, Nothing, drd("Al_T10"))
                    .AlT11 = IIf(drd("Al_T11") Is DBNull.Value, Nothing, drd("Al_T11"))
                    .AlT12 = IIf(drd("Al_T12") Is DBNull.Value, Nothing, drd("Al_T12"))
                    .AlT13 = IIf(drd("Al_T13") Is DBNull.Value, Nothing, drd("Al_T13"))
                    .AlT14 = IIf(drd("Al_T14") Is DBNull.Value, Nothing, drd("Al_T14"))
                    .AlT15 = IIf(drd("Al_T15") Is DBNull.Value, Nothing, drd("Al_T15"))
                    .AlT16 = IIf(drd("Al_T16") Is DBNull.Value, Nothing, drd("Al_T16"))
                    .AlT17 = IIf(drd("Al_T17") Is DBNull.Value, Nothing, drd("Al_T17"))
                    .AlT18 = IIf(drd("Al_T18") Is DBNull.Value, Nothing, drd("Al_T18"))
                    .AlT19 = IIf(drd("Al_T19") Is DBNull.Value, Nothing, drd("Al_T19"))
                    .AlT20 = IIf(drd("Al_T20") Is DBNull.Value, Nothing, drd("Al_T20"))
                    .CdIEstadualEmpresaUsuariaECF = IIf(drd("Cd_IEstadualEmpresaUsuariaECF") Is DBNull.Value, String.Empty, drd("Cd_IEstadualEmpresaUsuariaECF"))
                    ' The key properties are filled from the row, not from the arguments, so the
                    ' returned object reflects what the database holds even if the DAL matched
                    ' more loosely than the arguments suggest.
                    .CdPessoaUsuaria = IIf(drd("Cd_PessoaUsuaria") Is DBNull.Value, 0, drd("Cd_PessoaUsuaria"))
                    .DsContadorEspecificoOperacoesNaoFiscais = IIf(drd("Ds_ContadorEspecificoOperacoesNaoFiscais") Is DBNull.Value, String.Empty, drd("Ds_ContadorEspecificoOperacoesNaoFiscais"))
                    .DsContadorEspecificoRelatoriosGerenciais = IIf(drd("Ds_ContadorEspecificoRelatoriosGerenciais") Is DBNull.Value, String.Empty, drd("Ds_ContadorEspecificoRelatoriosGerenciais"))
                    .DsLetraIndicativaMemoriaAdicional = IIf(drd("Ds_LetraIndicativaMemoriaAdicional") Is DBNull.Value, String.Empty, drd("Ds_LetraIndicativaMemoriaAdicional"))
                    .DsMarcaECF = IIf(drd("Ds_MarcaECF") Is DBNull.Value, String.Empty, drd("Ds_MarcaECF"))
                    .DsModeloECF = IIf(drd("Ds_ModeloECF") Is DBNull.Value, String.Empty, drd("Ds_ModeloECF"))
                    .DsTipoECF = IIf(drd("Ds_TipoECF") Is DBNull.Value, String.Empty, drd("Ds_TipoECF"))
                    .DsTotalizadoresParciaisNaoSujeitosAoICMS = IIf(drd("Ds_TotalizadoresParciaisNaoSujeitosAoICMS") Is DBNull.Value, String.Empty, drd("Ds_TotalizadoresParciaisNaoSujeitosAoICMS"))
                    .DsVersaoSoftwareBasicoECF = IIf(drd("Ds_VersaoSoftwareBasicoECF") Is DBNull.Value, String.Empty, drd("Ds_VersaoSoftwareBasicoECF"))
                    .DtEmissaoReducaoZ = IIf(drd("Dt_EmissaoReducaoZ") Is DBNull.Value, Nothing, drd("Dt_EmissaoReducaoZ"))
                    .DtInstalacaoSoftwareECF = IIf(drd("Dt_InstalacaoSoftwareECF") Is DBNull.Value, Nothing, drd("Dt_InstalacaoSoftwareECF"))
                    ' When the stored movement date is NULL, the object gets the same default that
                    ' the guard above treats as "no date given".
                    .DtMovimento = IIf(drd("Dt_Movimento") Is DBNull.Value, Nothing, drd("Dt_Movimento"))
                    .IcPermiteDescontoISS = IIf(drd("Ic_PermiteDescontoISS") Is DBNull.Value, False, drd("Ic_PermiteDescontoISS"))
                    .IcSincronizado = IIf(drd("Ic_Sincronizado") Is DBNull.Value, False, drd("Ic_Sincronizado"))
                    .NoCheckSum = IIf(drd("No_Checksum") Is DBNull.Value, 0, drd("No_Checksum"))
                    .NoCnpjEmpresaUsuariaECF = IIf(drd("No_CnpjEmpresaUsuariaECF") Is DBNull.Value, String.Empty, drd("No_CnpjEmpresaUsuariaECF"))
                    .NoContadorComprovantesDebitoOuCredito = IIf(drd("No_ContadorComprovantesDebitoOuCredito") Is DBNull.Value, 0, drd("No_ContadorComprovantesDebitoOuCredito"))
                    .NoContadorComprovantesDebitoOuCreditoCancelados = IIf(drd("No_ContadorComprovantesDebitoOuCreditoCancelados") Is DBNull.Value, 0, drd("No_ContadorComprovantesDebitoOuCreditoCancelados"))
                    .NoContadorComprovantesDeDebitoOuCreditoNaoEmitidos = IIf(drd("No_ContadorComprovantesDeDebitoOuCreditoNaoEmitidos") Is DBNull.Value, 0, drd("No_ContadorComprovantesDeDebitoOuCreditoNaoEmitidos"))
                    .NoContadorCupomFiscal = IIf(drd("No_ContadorCupomFiscal") Is DBNull.Value, 0, drd("No_ContadorCupomFiscal"))
                    .NoContadorCupomFiscalCancelado = IIf(drd("No_ContadorCupomFiscalCancelado") Is DBNull.Value, 0, drd("No_ContadorCupomFiscalCancelado"))
                    .NoContadorFitaDetalheEmitida = IIf(drd("No_ContadorFitaDetalheEmitida") Is DBNull.Value, 0, drd("No_ContadorFitaDetalheEmitida"))
                    .NoContadorGeralOperacoesNaoFiscais = IIf(drd("No_ContadorGeralOperacoesNaoFiscais") Is DBNull.Value, 0, drd("No_ContadorGeralOperacoesNaoFiscais"))
                    .NoContadorGeralRelatorioGerencial = IIf(drd("No_ContadorGeralRelatorioGerencial") Is DBNull.Value, 0, drd("No_ContadorGeralRelatorioGerencial"))
                    .NoContadorOperacaoNaoFiscalCancelada = IIf(drd("No_ContadorOperacaoNaoFiscalCancelada") Is DBNull.Value, 0, drd("No_ContadorOperacaoNaoFiscalCancelada"))
                    .NoContadorReducaoZ = IIf(drd("No_ContadorReducaoZ") Is DBNull.Value, 0, drd("No_ContadorReducaoZ"))
                    .NoContadorReinicioDeOperacao = IIf(drd("No_ContadorReinicioDeOperacao") Is DBNull.Value, 0, drd("No_ContadorReinicioDeOperacao"))
                    ' The printer number comes back from the row with a 0 fallback, matching the 0
                    ' the guard treats as "no printer given".
                    .NoImpressora = IIf(drd("No_Impressora") Is DBNull.Value, 0, drd("No_Impressora"))
                    .NoModoEmissaoReducaoZ = IIf(drd("No_ModoEmissaoReducaoZ") Is DBNull.Value, 0, drd("No_ModoEmissaoReducaoZ"))
                    .NoOrdemUsuario = IIf(drd("No_OrdemUsuario") Is DBNull.Value, 0, drd("No_OrdemUsuario"))
                    .NoSerie = IIf(drd("No_Serie") Is DBNull.Value, String.Empty, drd("No_Serie"))
                    .QtContOperacoes = IIf(drd("Qt_ContOperacoes") Is DBNull.Value, 0, drd("Qt_ContOperacoes"))
                    .QtContReducoes = IIf(drd("Qt_ContReducoes") Is DBNull.Value, 0, drd("Qt_ContReducoes"))
                    .TpT01 = IIf(drd("Tp_T01") Is DBNull.Value, 0, drd("Tp_T01"))
                    .TpT02 = IIf(drd("Tp_T02") Is DBNull.Value, 0, drd("Tp_T02"))
                    .TpT03 = IIf(drd("Tp_T03") Is DBNull.Value, 0, drd("Tp_T03"))
                    .TpT04 = IIf(drd("Tp_T04") Is DBNull.Value, 0, drd("Tp_T04"))
                    .TpT05 = IIf(drd("Tp_T05") Is DBNull.Value, 0, drd("Tp_T05"))
                    .TpT06 = IIf(drd("Tp_T06") Is DBNull.Value, 0, drd("Tp_T06"))
                    .TpT07 = IIf(drd("Tp_T07") Is DBNull.Value, 0, drd("Tp_T07"))
                    .TpT08 = IIf(drd("Tp_T08") Is DBNull.Value, 0, drd("Tp_T08"))
                    .TpT09 = IIf(drd("Tp_T09") Is DBNull.Value, 0, drd("Tp_T09"))
                    .TpT10 = IIf(drd("Tp_T10") Is DBNull.Value, 0, drd("Tp_T10"))
                    .TpT11 = IIf(drd("Tp_T11") Is DBNull.Value, 0, drd("Tp_T11"))
                    .TpT12 = IIf(drd("Tp_T12") Is DBNull.Value, 0, drd("Tp_T12"))
                    .TpT13 = IIf(drd("Tp_T13") Is DBNull.Value, 0, drd("Tp_T13"))
                    .TpT14 = IIf(drd("Tp_T14") Is DBNull.Value, 0, drd("Tp_T14"))
                    .TpT15 = IIf(drd("Tp_T15") Is DBNull.Value, 0, drd("Tp_T15"))
                    .TpT16 = IIf(drd("Tp_T16") Is DBNull.Value, 0, drd("Tp_T16"))
                    .TpT17 = IIf(drd("Tp_T17") Is DBNull.Value, 0, drd("Tp_T17"))
                    .TpT18 = IIf(drd("Tp_T18") Is DBNull.Value, 0, drd("Tp_T18"))
                    .TpT19 = IIf(drd("Tp_T19") Is DBNull.Value, 0, drd("Tp_T19"))
                    .TpT20 = IIf(drd("Tp_T20") Is DBNull.Value, 0, drd("Tp_T20"))
                    .VlAcrescimosICMS = IIf(drd("Vl_AcrescimosICMS") Is DBNull.Value, Nothing, drd("Vl_AcrescimosICMS"))
                    .VlAcrescimosISS = IIf(drd("Vl_AcrescimosISS") Is DBNull.Value, Nothing, drd("Vl_AcrescimosISS"))
                    .VlCancelamentosICMS = IIf(drd("Vl_CancelamentosICMS") Is DBNull.Value, Nothing, drd("Vl_CancelamentosICMS"))
                    .VlCancelamentosISS = IIf(drd("Vl_CancelamentosISS") Is DBNull.Value, Nothing, drd("Vl_CancelamentosISS"))
                    .VlDescontosICMS = IIf(drd("Vl_DescontosICMS") Is DBNull.Value, Nothing, drd("Vl_DescontosICMS"))
                    .VlDescontosISS = IIf(drd("Vl_DescontosISS") Is DBNull.Value, Nothing, drd("Vl_DescontosISS"))
                    .VlGTotalFinal = IIf(drd("Vl_GTotalFinal") Is DBNull.Value, Nothing, drd("Vl_GTotalFinal"))
                    .VlIsentasICMS = IIf(drd("Vl_IsentasICMS") Is DBNull.Value, Nothing, drd("Vl_IsentasICMS"))
                    .VlIsentasISS = IIf(drd("Vl_IsentasISS") Is DBNull.Value, Nothing, drd("Vl_IsentasISS"))
                    .VlNaoIncidenciaICMS = IIf(drd("Vl_NaoIncidenciaICMS") Is DBNull.Value, Nothing, drd("Vl_NaoIncidenciaICMS"))
                    .VlNaoIncidenciaISS = IIf(drd("Vl_NaoIncidenciaISS") Is DBNull.Value, Nothing, drd("Vl_NaoIncidenciaISS"))
                    .VlSubTribICMS = IIf(drd("Vl_SubTribICMS") Is DBNull.Value, Nothing, drd("Vl_SubTribICMS"))
                    .VlSubTribISS = IIf(drd("Vl_SubTribISS") Is DBNull.Value, Nothing, drd("Vl_SubTribISS"))
                    .VlT01 = IIf(drd("Vl_T01") Is DBNull.Value, Nothing, drd("Vl_T01"))
                    .VlT02 = IIf(drd("Vl_T02") Is DBNull.Value, Nothing, drd("Vl_T02"))
                    .VlT03 = IIf(drd("Vl_T03") Is DBNull.Value, Nothing, drd("Vl_T03"))
                    .VlT04 = IIf(drd("Vl_T04") Is DBNull.Value, Nothing, drd("Vl_T04"))
                    .VlT05 = IIf(drd("Vl_T05") Is DBNull.Value, Nothing, drd("Vl_T05"))
                    .VlT06 = IIf(drd("Vl_T06") Is DBNull.Value, Nothing, drd("Vl_T06"))
                    .VlT07 = IIf(drd("Vl_T07") Is DBNull.Value, Nothing, drd("Vl_T07"))
                    .VlT08 = IIf(drd("Vl_T08") Is DBNull.Value, Nothing, drd("Vl_T08"))
                    .VlT09 = IIf(drd("Vl_T09") Is DBNull.Value, Nothing, drd("Vl_T09"))
                    .VlT10 = IIf(drd("Vl_T10") Is DBNull.Value, Nothing, drd("Vl_T10"))
                    .VlT11 = IIf(drd("Vl_T11") Is DBNull.Value, Nothing, drd("Vl_T11"))
                    .VlT12 = IIf(drd("Vl_T12") Is DBNull.Value, Nothing, drd("Vl_T12"))
                    .VlT13 = IIf(drd("Vl_T13") Is DBNull.Value, Nothing, drd("Vl_T13"))
                    .VlT14 = IIf(drd("Vl_T14") Is DBNull.Value, Nothing, drd("Vl_T14"))
                    .VlT15 = IIf(drd("Vl_T15") Is DBNull.Value, Nothing, drd("Vl_T15"))
                    .VlT16 = IIf(drd("Vl_T16") Is DBNull.Value, Nothing, drd("Vl_T16"))
                    .VlT17 = IIf(drd("Vl_T17") Is DBNull.Value, Nothing, drd("Vl_T17"))
                    .VlT18 = IIf(drd("Vl_T18") Is DBNull.Value, Nothing, drd("Vl_T18"))
                    .VlT19 = IIf(drd("Vl_T19") Is DBNull.Value, Nothing, drd("Vl_T19"))
                    .VlT20 = IIf(drd("Vl_T20") Is DBNull.Value, Nothing, drd("Vl_T20"))
                    .VlTotalizadorAcrescimosNaoFiscais = IIf(drd("Vl_TotalizadorAcrescimosNaoFiscais") Is DBNull.Value, Nothing, drd("Vl_TotalizadorAcrescimosNaoFiscais"))
                    .VlTotalizadorCancelamentosNaoFiscais = IIf(drd("Vl_TotalizadorCancelamentosNaoFiscais") Is DBNull.Value, Nothing, drd("Vl_TotalizadorCancelamentosNaoFiscais"))
                    .VlTotalizadorDescontosNaoFiscais = IIf(drd("Vl_TotalizadorDescontosNaoFiscais") Is DBNull.Value, Nothing, drd("Vl_TotalizadorDescontosNaoFiscais"))
                    .VlTotalizadorSangria = IIf(drd("Vl_TotalizadorSangria") Is DBNull.Value, Nothing, drd("Vl_TotalizadorSangria"))
                    .VlTotalizadorSuprimento = IIf(drd("Vl_TotalizadorSuprimento") Is DBNull.Value, Nothing, drd("Vl_TotalizadorSuprimento"))
                    .DsT17 = IIf(drd("Ds_T17") Is DBNull.Value, String.Empty, drd("Ds_T17"))
                    .DsT18 = IIf(drd("Ds_T18") Is DBNull.Value, String.Empty, drd("Ds_T18"))
                    .DsT19 = IIf(drd("Ds_T19") Is DBNull.Value, String.Empty, drd("Ds_T19"))
                    .DsT20 = IIf(drd("Ds_T20") Is DBNull.Value, String.Empty, drd("Ds_T20"))
                    .NoCheckSum = IIf(drd("No_CheckSum") Is DBNull.Value, 0, drd("No_CheckSum"))
                End With
            End If
        Catch ex As Exception
            ' Rethrows after the Finally block has closed both the connection and the reader.
            Throw ex
        Finally
            ' Closing happens here whether or not a row was found.
            BDados.FecharConexao()
            If drd IsNot Nothing Then
                drd.Close()
            End If
        End Try
        ' Nothing when no row was read; callers must check before using the result.
        Return oBO
    End Function

    ''' <summary>
    ''' Performs the same read and mapping as Consultar but never opens or closes BDados: the caller
    ''' must open the connection first and close it afterwards, typically after building this class
    ''' with the Friend constructor. Only the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtMovimento As Date = Nothing, Optional ByVal NoImpressora As Byte = 0) As List(Of ReducaoZBO)
        Dim oDAL = FabricaDeDados.FabricarReducaoZDAL()
        Dim drd = CType(Nothing, IDataReader)
        Dim retornoBO = New List(Of ReducaoZBO)
        Try
            ' The permission check runs on the connection the caller already opened; if it is
            ' closed, the user lookup inside _acessoPermitido is what fails first.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Uses the same DAL entry point and filters as Consultar, so both return the same rows
            ' for the same arguments.
            drd = oDAL._consultar(BDados, CdPessoaUsuaria, DtMovimento, NoImpressora)
            ' Rows are mapped in reader order, one object per row, exactly as in Consultar.
            Do While drd.Read()
                Dim oBO = New ReducaoZBO(BDados)
                With oBO
                    ' The mapping repeats Consultar's column by column, so a column change must be
                    ' made here too.
                    .AlT01 = IIf(drd("Al_T01") Is DBNull.Value, Nothing, drd("Al_T01"))
                    .AlT02 = IIf(drd("Al_T02") Is DBNull.Value, Nothing, drd("Al_T02"))
                    .AlT03 = IIf(drd("Al_T03") Is DBNull.Value, Nothing, drd("Al_T03"))
                    .AlT04 = IIf(drd("Al_T04") Is DBNull.Value, Nothing, drd("Al_T04"))
                    .AlT05 = IIf(drd("Al_T05") Is DBNull.Value, Nothing, drd("Al_T05"))
                    .AlT06 = IIf(drd("Al_T06") Is DBNull.Value, Nothing, drd("Al_T06"))
                    .AlT07 = IIf(drd("Al_T07") Is DBNull.Value, Nothing, drd("Al_T07"))
                    .AlT08 = IIf(drd("Al_T08") Is DBNull.Value, Nothing, drd("Al_T08"))
                    .AlT09 = IIf(drd("Al_T09") Is DBNull.Value, Nothing, drd("Al_T09"))
                    .AlT10 = IIf(drd("Al_T10") Is DBNull.Value, Nothing, drd("Al_T10"))
                    .AlT11 = IIf(drd("Al_T11") Is DBNull.Value, Nothing, drd("Al_T11"))
                    .AlT12 = IIf(drd("Al_T12") Is DBNull.Value, Nothing, drd("Al_T12"))
                    .AlT13 = IIf(drd("Al_T13") Is DBNull.Value, Nothing, drd("Al_T13"))
                    .AlT14 = IIf(drd("Al_T14") Is DBNull.Value, Nothing, drd("Al_T14"))
                    .AlT15 = IIf(drd("Al_T15") Is DBNull.Value, Nothing, drd("Al_T15"))
                    .AlT16 = IIf(drd("Al_T16") Is DBNull.Value, Nothing, drd("Al_T16"))
                    .AlT17 = IIf(drd("Al_T17") Is DBNull.Value, Nothing, drd("Al_T17"))
                    .AlT18 = IIf(drd("Al_T18") Is DBNull.Value, Nothing, drd("Al_T18"))
                    .AlT19 = IIf(drd("Al_T19") Is DBNull.Value, Nothing, drd("Al_T19"))
                    .AlT20 = IIf(drd("Al_T20") Is DBNull.Value, Nothing, drd("Al_T20"))
                    .CdIEstadualEmpresaUsuariaECF = IIf(drd("Cd_IEstadualEmpresaUsuariaECF") Is DBNull.Value, String.Empty, drd("Cd_IEstadualEmpresaUsuariaECF"))
                    .CdPessoaUsuaria = IIf(drd("Cd_PessoaUsuaria") Is DBNull.Value, 0, drd("Cd_PessoaUsuaria"))
                    .DsContadorEspecificoOperacoesNaoFiscais = IIf(drd("Ds_ContadorEspecificoOperacoesNaoFiscais") Is DBNull.Value, String.Empty, drd("Ds_ContadorEspecificoOperacoesNaoFiscais"))
                    .DsContadorEspecificoRelatoriosGerenciais = IIf(drd("Ds_ContadorEspecificoRelatoriosGerenciais") Is DBNull.Value, String.Empty, drd("Ds_ContadorEspecificoRelatoriosGerenciais"))
                    .DsLetraIndicativaMemoriaAdicional = IIf(drd("Ds_LetraIndicativaMemoriaAdicional") Is DBNull.Value, String.Empty, drd("Ds_LetraIndicativaMemoriaAdicional"))
                    .DsMarcaECF = IIf(drd("Ds_MarcaECF") Is DBNull.Value, String.Empty, drd("Ds_MarcaECF"))
                    .DsModeloECF = IIf(drd("Ds_ModeloECF") Is DBNull.Value, String.Empty, drd("Ds_ModeloECF"))
                    .DsTipoECF = IIf(drd("Ds_TipoECF") Is DBNull.Value, String.Empty, drd("Ds_TipoECF"))
                    .DsTotalizadoresParciaisNaoSujeitosAoICMS = IIf(drd("Ds_TotalizadoresParciaisNaoSujeitosAoICMS") Is DBNull.Value, String.Empty, drd("Ds_TotalizadoresParciaisNaoSujeitosAoICMS"))
                    .DsVersaoSoftwareBasicoECF = IIf(drd("Ds_VersaoSoftwareBasicoECF") Is DBNull.Value, String.Empty, drd("Ds_VersaoSoftwareBasicoECF"))
                    .DtEmissaoReducaoZ = IIf(drd("Dt_EmissaoReducaoZ") Is DBNull.Value, Nothing, drd("Dt_EmissaoReducaoZ"))
                    .DtInstalacaoSoftwareECF = IIf(drd("Dt_InstalacaoSoftwareECF") Is DBNull.Value, Nothing, drd("Dt_InstalacaoSoftwareECF"))
                    .DtMovimento = IIf(drd("Dt_Movimento") Is DBNull.Value, Nothing, drd("Dt_Movimento"))
                    .IcPermiteDescontoISS = IIf(drd("Ic_PermiteDescontoISS") Is DBNull.Value, False, drd("Ic_PermiteDescontoISS"))
                    .IcSincronizado = IIf(drd("Ic_Sincronizado") Is DBNull.Value, False, drd("Ic_Sincronizado"))
                    .NoCheckSum = IIf(drd("No_Checksum") Is DBNull.Value, 0, drd("No_Checksum"))
                    .NoCnpjEmpresaUsuariaECF = IIf(drd("No_CnpjEmpresaUsuariaECF") Is DBNull.Value, String.Empty, drd("No_CnpjEmpresaUsuariaECF"))
                    .NoContadorComprovantesDebitoOuCredito = IIf(drd("No_ContadorComprovantesDebitoOuCredito") Is DBNull.Value, 0, drd("No_ContadorComprovantesDebitoOuCredito"))
                    .NoContadorComprovantesDebitoOuCreditoCancelados = IIf(drd("No_ContadorComprovantesDebitoOuCreditoCancelados") Is DBNull.Value, 0, drd("No_ContadorComprovantesDebitoOuCreditoCancelados"))
                    .NoContadorComprovantesDeDebitoOuCreditoNaoEmitidos = IIf(drd("No_ContadorComprovantesDeDebitoOuCreditoNaoEmitidos") Is DBNull.Value, 0, drd("No_ContadorComprovantesDeDebitoOuCreditoNaoEmitidos"))
                    .NoContadorCupomFiscal = IIf(drd("No_ContadorCupomFiscal") Is DBNull.Value, 0, drd("No_ContadorCupomFiscal"))
                    .NoContadorCupomFiscalCancelado = IIf(drd("No_ContadorCupomFiscalCancelado") Is DBNull.Value, 0, drd("No_ContadorCupomFiscalCancelado"))
                    .NoContadorFitaDetalheEmitida = IIf(drd("No_ContadorFitaDetalheEmitida") Is DBNull.Value, 0, drd("No_ContadorFitaDetalheEmitida"))
                    .NoContadorGeralOperacoesNaoFiscais = IIf(drd("No_ContadorGeralOperacoesNaoFiscais") Is DBNull.Value, 0, drd("No_ContadorGeralOperacoesNaoFiscais"))
                    .NoContadorGeralRelatorioGerencial = IIf(drd("No_ContadorGeralRelatorioGerencial") Is DBNull.Value, 0, drd("No_ContadorGeralRelatorioGerencial"))
                    .NoContadorOperacaoNaoFiscalCancelada = IIf(drd("No_ContadorOperacaoNaoFiscalCancelada") Is DBNull.Value, 0, drd("No_ContadorOperacaoNaoFiscalCancelada"))
                    .NoContadorReducaoZ = IIf(drd("No_ContadorReducaoZ") Is DBNull.Value, 0, drd("No_ContadorReducaoZ"))
                    .NoContadorReinicioDeOperacao = IIf(drd("No_ContadorReinicioDeOperacao") Is DBNull.Value, 0, drd("No_ContadorReinicioDeOperacao"))
                    .NoImpressora = IIf(drd("No_Impressora") Is DBNull.Value, 0, drd("No_Impressora"))
                    .NoModoEmissaoReducaoZ = IIf(drd("No_ModoEmissaoReducaoZ") Is DBNull.Value, 0, drd("No_ModoEmissaoReducaoZ"))
                    .NoOrdemUsuario = IIf(drd("No_OrdemUsuario") Is DBNull.Value, 0, drd("No_OrdemUsuario"))
                    .NoSerie = IIf(drd("No_Serie") Is DBNull.Value, String.Empty, drd("No_Serie"))
                    .QtContOperacoes = IIf(drd("Qt_ContOperacoes") Is DBNull.Value, 0, drd("Qt_ContOperacoes"))
                    .QtContReducoes = IIf(drd("Qt_ContReducoes") Is DBNull.Value, 0, drd("Qt_ContReducoes"))
                    .TpT01 = IIf(drd("Tp_T01") Is DBNull.Value, 0, drd("Tp_T01"))
                    .TpT02 = IIf(drd("Tp_T02") Is DBNull.Value, 0, drd("Tp_T02"))
                    .TpT03 = IIf(drd("Tp_T03") Is DBNull.Value, 0, drd("Tp_T03"))
                    .TpT04 = IIf(drd("Tp_T04") Is DBNull.Value, 0, drd("Tp_T04"))
                    .TpT05 = IIf(drd("Tp_T05") Is DBNull.Value, 0, drd("Tp_T05"))
                    .TpT06 = IIf(drd("Tp_T06") Is DBNull.Value, 0, drd("Tp_T06"))
                    .TpT07 = IIf(drd("Tp_T07") Is DBNull.Value, 0, drd("Tp_T07"))
                    .TpT08 = IIf(drd("Tp_T08") Is DBNull.Value, 0, drd("Tp_T08"))
                    .TpT09 = IIf(drd("Tp_T09") Is DBNull.Value, 0, drd("Tp_T09"))
                    .TpT10 = IIf(drd("Tp_T10") Is DBNull.Value, 0, drd("Tp_T10"))
                    .TpT11 = IIf(drd("Tp_T11") Is DBNull.Value, 0, drd("Tp_T11"))
                    .TpT12 = IIf(drd("Tp_T12") Is DBNull.Value, 0, drd("Tp_T12"))
                    .TpT13 = IIf(drd("Tp_T13") Is DBNull.Value, 0, drd("Tp_T13"))
                    .TpT14 = IIf(drd("Tp_T14") Is DBNull.Value, 0, drd("Tp_T14"))
                    .TpT15 = IIf(drd("Tp_T15") Is DBNull.Value, 0, drd("Tp_T15"))
                    .TpT16 = IIf(drd("Tp_T16") Is DBNull.Value, 0, drd("Tp_T16"))
                    .TpT17 = IIf(drd("Tp_T17") Is DBNull.Value, 0, drd("Tp_T17"))
                    .TpT18 = IIf(drd("Tp_T18") Is DBNull.Value, 0, drd("Tp_T18"))
                    .TpT19 = IIf(drd("Tp_T19") Is DBNull.Value, 0, drd("Tp_T19"))
                    .TpT20 = IIf(drd("Tp_T20") Is DBNull.Value, 0, drd("Tp_T20"))
                    .VlAcrescimosICMS = IIf(drd("Vl_AcrescimosICMS") Is DBNull.Value, Nothing, drd("Vl_AcrescimosICMS"))
                    .VlAcrescimosISS = IIf(drd("Vl_AcrescimosISS") Is DBNull.Value, Nothing, drd("Vl_AcrescimosISS"))
                    .VlCancelamentosICMS = IIf(drd("Vl_CancelamentosICMS") Is DBNull.Value, Nothing, drd("Vl_CancelamentosICMS"))
                    .VlCancelamentosISS = IIf(drd("Vl_CancelamentosISS") Is DBNull.Value, Nothing, drd("Vl_CancelamentosISS"))
                    .VlDescontosICMS = IIf(drd("Vl_DescontosICMS") Is DBNull.Value, Nothing, drd("Vl_DescontosICMS"))
                    .VlDescontosISS = IIf(drd("Vl_DescontosISS") Is DBNull.Value, Nothing, drd("Vl_DescontosISS"))
                    .VlGTotalFinal = IIf(drd("Vl_GTotalFinal") Is DBNull.Value, Nothing, drd("Vl_GTotalFinal"))
                    .VlIsentasICMS = IIf(drd("Vl_IsentasICMS") Is DBNull.Value, Nothing, drd("Vl_IsentasICMS"))
                    .VlIsentasISS = IIf(drd("Vl_IsentasISS") Is DBNull.Value, Nothing, drd("Vl_IsentasISS"))
                    .VlNaoIncidenciaICMS = IIf(drd("Vl_NaoIncidenciaICMS") Is DBNull.Value, Nothing, drd("Vl_NaoIncidenciaICMS"))
                    .VlNaoIncidenciaISS = IIf(drd("Vl_NaoIncidenciaISS") Is DBNull.Value, Nothing, drd("Vl_NaoIncidenciaISS"))
                    .VlSubTribICMS = IIf(drd("Vl_SubTribICMS") Is DBNull.Value, Nothing, drd("Vl_SubTribICMS"))
                    .VlSubTribISS = IIf(drd("Vl_SubTribISS") Is DBNull.Value, Nothing, drd("Vl_SubTribISS"))
                    .VlT01 = IIf(drd("Vl_T01") Is DBNull.Value, Nothing, drd("Vl_T01"))
                    .VlT02 = IIf(drd("Vl_T02") Is DBNull.Value, Nothing, drd("Vl_T02"))
                    .VlT03 = IIf(drd("Vl_T03") Is DBNull.Value, Nothing, drd("Vl_T03"))
                    .VlT04 = IIf(drd("Vl_T04") Is DBNull.Value, Nothing, drd("Vl_T04"))
                    .VlT05 = IIf(drd("Vl_T05") Is DBNull.Value, Nothing, drd("Vl_T05"))
                    .VlT06 = IIf(drd("Vl_T06") Is DBNull.Value, Nothing, drd("Vl_T06"))
                    .VlT07 = IIf(drd("Vl_T07") Is DBNull.Value, Nothing, drd("Vl_T07"))
                    .VlT08 = IIf(drd("Vl_T08") Is DBNull.Value, Nothing, drd("Vl_T08"))
                    .VlT09 = IIf(drd("Vl_T09") Is DBNull.Value, Nothing, drd("Vl_T09"))
                    .VlT10 = IIf(drd("Vl_T10") Is DBNull.Value, Nothing, drd("Vl_T10"))
                    .VlT11 = IIf(drd("Vl_T11") Is DBNull.Value, Nothing, drd("Vl_T11"))
                    .VlT12 = IIf(drd("Vl_T12") Is DBNull.Value, Nothing, drd("Vl_T12"))
                    .VlT13 = IIf(drd("Vl_T13") Is DBNull.Value, Nothing, drd("Vl_T13"))
                    .VlT14 = IIf(drd("Vl_T14") Is DBNull.Value, Nothing, drd("Vl_T14"))
                    .VlT15 = IIf(drd("Vl_T15") Is DBNull.Value, Nothing, drd("Vl_T15"))
                    .VlT16 = IIf(drd("Vl_T16") Is DBNull.Value, Nothing, drd("Vl_T16"))
                    .VlT17 = IIf(drd("Vl_T17") Is DBNull.Value, Nothing, drd("Vl_T17"))
                    .VlT18 = IIf(drd("Vl_T18") Is DBNull.Value, Nothing, drd("Vl_T18"))
                    .VlT19 = IIf(drd("Vl_T19") Is DBNull.Value, Nothing, drd("Vl_T19"))
                    .VlT20 = IIf(drd("Vl_T20") Is DBNull.Value, Nothing, drd("Vl_T20"))
                    .VlTotalizadorAcrescimosNaoFiscais = IIf(drd("Vl_TotalizadorAcrescimosNaoFiscais") Is DBNull.Value, Nothing, drd("Vl_TotalizadorAcrescimosNaoFiscais"))
                    .VlTotalizadorCancelamentosNaoFiscais = IIf(drd("Vl_TotalizadorCancelamentosNaoFiscais") Is DBNull.Value, Nothing, drd("Vl_TotalizadorCancelamentosNaoFiscais"))
                    .VlTotalizadorDescontosNaoFiscais = IIf(drd("Vl_TotalizadorDescontosNaoFiscais") Is DBNull.Value, Nothing, drd("Vl_TotalizadorDescontosNaoFiscais"))
                    .VlTotalizadorSangria = IIf(drd("Vl_TotalizadorSangria") Is DBNull.Value, Nothing, drd("Vl_TotalizadorSangria"))
                    .VlTotalizadorSuprimento = IIf(drd("Vl_TotalizadorSuprimento") Is DBNull.Value, Nothing, drd("Vl_TotalizadorSuprimento"))
                    .DsT17 = IIf(drd("Ds_T17") Is DBNull.Value, String.Empty, drd("Ds_T17"))
                    .DsT18 = IIf(drd("Ds_T18") Is DBNull.Value, String.Empty, drd("Ds_T18"))
                    .DsT19 = IIf(drd("Ds_T19") Is DBNull.Value, String.Empty, drd("Ds_T19"))
                    .DsT20 = IIf(drd("Ds_T20") Is DBNull.Value, String.Empty, drd("Ds_T20"))
                    .NoCheckSum = IIf(drd("No_CheckSum") Is DBNull.Value, 0, drd("No_CheckSum"))
                End With
                ' Each object, like those from Consultar, is bound to this instance's BDados and
                ' therefore to the caller's open connection.
                retornoBO.Add(oBO)
            Loop
        Catch ex As Exception
            ' Rethrows without touching the connection, which stays in whatever state the caller
            ' left it.
            Throw ex
        Finally
            ' Only the reader is released here; closing the connection remains the caller's job.
            If drd IsNot Nothing Then
                drd.Close()
            End If
        End Try
        ' Empty list when no row matched; never Nothing.
        Return retornoBO
    End Function

    ''' <summary>
    ''' Single-row counterpart of _consultar: same guard and mapping as Obter, but the caller owns
    ''' opening and closing BDados, and only the reader is closed here.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef DtMovimento As Date, ByRef NoImpressora As Byte) As ReducaoZBO
        ' Same all-empty guard as Obter, evaluated before any database access.
        If CdPessoaUsuaria = 0 And DtMovimento = Nothing And NoImpressora = 0 Then
            Throw New Exception("Erro na consulta da ReducaoZ, não foi informado o código para pesquisa")
        End If
        Dim oDAL = FabricaDeDados.FabricarReducaoZDAL()
        Dim drd As IDataReader = Nothing
        Dim oBO As ReducaoZBO = Nothing
        Try
            ' Runs on the caller's already-open connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Same DAL call as Obter, so both methods find the same row for the same arguments.
            drd = oDAL._obter(BDados, CdPessoaUsuaria, DtMovimento, NoImpressora)
            ' Only the first row is mapped; further rows are dropped when the reader closes.
            If drd.Read() Then
                oBO = New ReducaoZBO(BDados)
                With oBO
                    ' The column mapping repeats Obter's exactly, so both must change together.
                    .AlT01 = IIf(drd("Al_T01") Is DBNull.Value, Nothing, drd("Al_T01"))
                    .AlT02 = IIf(drd("Al_T02") Is DBNull.Value, Nothing, drd("Al_T02"))
                    .AlT03 = IIf(drd("Al_T03") Is DBNull.Value, Nothing, drd("Al_T03"))
                    .AlT04 = IIf(drd("Al_T04") Is DBNull.Value, Nothing, drd("Al_T04"))
                    .AlT05 = IIf(drd("Al_T05") Is DBNull.Value, Nothing, drd("Al_T05"))
                    .AlT06 = IIf(drd("Al_T06") Is DBNull.Value, Nothing, drd("Al_T06"))
                    .AlT07 = IIf(drd("Al_T07") Is DBNull.Value, Nothing, drd("Al_T07"))
                    .AlT08 = IIf(drd("Al_T08") Is DBNull.Value, Nothing, drd("Al_T08"))
                    .AlT09 = IIf(drd("Al_T09") Is DBNull.Value, Nothing, drd("Al_T09"))
                    .AlT10 = IIf(drd("Al_T10") Is DBNull.Value, Nothing, drd("Al_T10"))
                    .AlT11 = IIf(drd("Al_T11") Is DBNull.Value, Nothing, drd("Al_T11"))
                    .AlT12 = IIf(drd("Al_T12") Is DBNull.Value, Nothing, drd("Al_T12"))
                    .AlT13 = IIf(drd("Al_T13") Is DBNull.Value, Nothing, drd("Al_T13"))
                    .AlT14 = IIf(drd("Al_T14") Is DBNull.Value, Nothing, drd("Al_T14"))
                    .AlT15 = IIf(drd("Al_T15") Is DBNull.Value, Nothing, drd("Al_T15"))
                    .AlT16 = IIf(drd("Al_T16") Is DBNull.Value, Nothing, drd("Al_T16"))
                    .AlT17 = IIf(drd("Al_T17") Is DBNull.Value, Nothing, drd("Al_T17"))
                    .AlT18 = IIf(drd("Al_T18") Is DBNull.Value, Nothing, drd("Al_T18"))
                    .AlT19 = IIf(drd("Al_T19") Is DBNull.Value, Nothing, drd("Al_T19"))
                    .AlT20 = IIf(drd("Al_T20") Is DBNull.Value, Nothing, drd("Al_T20"))
                    .CdIEstadualEmpresaUsuariaECF = IIf(drd("Cd_IEstadualEmpresaUsuariaECF") Is DBNull.Value, String.Empty, drd("Cd_IEstadualEmpresaUsuariaECF"))
                    .CdPessoaUsuaria = IIf(drd("Cd_PessoaUsuaria") Is DBNull.Value, 0, drd("Cd_PessoaUsuaria"))
                    .DsContadorEspecificoOperacoesNaoFiscais = IIf(drd("Ds_ContadorEspecificoOperacoesNaoFiscais") Is DBNull.Value, String.Empty, drd("Ds_ContadorEspecificoOperacoesNaoFiscais"))
                    .DsContadorEspecificoRelatoriosGerenciais = IIf(drd("Ds_ContadorEspecificoRelatoriosGerenciais") Is DBNull.Value, String.Empty, drd("Ds_ContadorEspecificoRelatoriosGerenciais"))
                    .DsLetraIndicativaMemoriaAdicional = IIf(drd("Ds_LetraIndicativaMemoriaAdicional") Is DBNull.Value, String.Empty, drd("Ds_LetraIndicativaMemoriaAdicional"))
                    .DsMarcaECF = IIf(drd("Ds_MarcaECF") Is DBNull.Value, String.Empty, drd("Ds_MarcaECF"))
                    .DsModeloECF = IIf(drd("Ds_ModeloECF") Is DBNull.Value, String.Empty, drd("Ds_ModeloECF"))
                    .DsTipoECF = IIf(drd("Ds_TipoECF") Is DBNull.Value, String.Empty, drd("Ds_TipoECF"))
                    .DsTotalizadoresParciaisNaoSujeitosAoICMS = IIf(drd("Ds_TotalizadoresParciaisNaoSujeitosAoICMS") Is DBNull.Value, String.Empty, drd("Ds_TotalizadoresParciaisNaoSujeitosAoICMS"))
                    .DsVersaoSoftwareBasicoECF = IIf(drd("Ds_VersaoSoftwareBasicoECF") Is DBNull.Value, String.Empty, drd("Ds_VersaoSoftwareBasicoECF"))
                    .DtEmissaoReducaoZ = IIf(drd("Dt_EmissaoReducaoZ") Is DBNull.Value, Nothing, drd("Dt_EmissaoReducaoZ"))
                    .DtInstalacaoSoftwareECF = IIf(drd("Dt_InstalacaoSoftwareECF") Is DBNull.Value, Nothing, drd("Dt_InstalacaoSoftwareECF"))
                    .DtMovimento = IIf(drd("Dt_Movimento") Is DBNull.Value, Nothing, drd("Dt_Movimento"))
                    .IcPermiteDescontoISS = IIf(drd("Ic_PermiteDescontoISS") Is DBNull.Value, False, drd("Ic_PermiteDescontoISS"))
                    .IcSincronizado = IIf(drd("Ic_Sincronizado") Is DBNull.Value, False, drd("Ic_Sincronizado"))
                    .NoCheckSum = IIf(drd("No_Checksum") Is DBNull.Value, 0, drd("No_Checksum"))
                    .NoCnpjEmpresaUsuariaECF = IIf(drd("No_CnpjEmpresaUsuariaECF") Is DBNull.Value, String.Empty, drd("No_CnpjEmpresaUsuariaECF"))
                    .NoContadorComprovantesDebitoOuCredito = IIf(drd("No_ContadorComprovantesDebitoOuCredito") Is DBNull.Value, 0, drd("No_ContadorComprovantesDebitoOuCredito"))
                    .NoContadorComprovantesDebitoOuCreditoCancelados = IIf(drd("No_ContadorComprovantesDebitoOuCreditoCancelados") Is DBNull.Value, 0, drd("No_ContadorComprovantesDebitoOuCreditoCancelados"))
                    .NoContadorComprovantesDeDebitoOuCreditoNaoEmitidos = IIf(drd("No_ContadorComprovantesDeDebitoOuCreditoNaoEmitidos") Is DBNull.Value, 0, drd("No_ContadorComprovantesDeDebitoOuCreditoNaoEmitidos"))
                    .NoContadorCupomFiscal = IIf(drd("No_ContadorCupomFiscal") Is DBNull.Value, 0, drd("No_ContadorCupomFiscal"))
                    .NoContadorCupomFiscalCancelado = IIf(drd("No_ContadorCupomFiscalCancelado") Is DBNull.Value, 0, drd("No_ContadorCupomFiscalCancelado"))
                    .NoContadorFitaDetalheEmitida = IIf(drd("No_ContadorFitaDetalheEmitida") Is DBNull.Value, 0, drd("No_ContadorFitaDetalheEmitida"))
                    .NoContadorGeralOperacoesNaoFiscais = IIf(drd("No_ContadorGeralOperacoesNaoFiscais") Is DBNull.Value, 0, drd("No_ContadorGeralOperacoesNaoFiscais"))
                    .NoContadorGeralRelatorioGerencial = IIf(drd("No_ContadorGeralRelatorioGerencial") Is DBNull.Value, 0, drd("No_ContadorGeralRelatorioGerencial"))
                    .NoContadorOperacaoNaoFiscalCancelada = IIf(drd("No_ContadorOperacaoNaoFiscalCancelada") Is DBNull.Value, 0, drd("No_ContadorOperacaoNaoFiscalCancelada"))
                    .NoContadorReducaoZ = IIf(drd("No_ContadorReducaoZ") Is DBNull.Value, 0, drd("No_ContadorReducaoZ"))
                    .NoContadorReinicioDeOperacao = IIf(drd("No_ContadorReinicioDeOperacao") Is DBNull.Value, 0, drd("No_ContadorReinicioDeOperacao"))
                    .NoImpressora = IIf(drd("No_Impressora") Is DBNull.Value, 0, drd("No_Impressora"))
                    .NoModoEmissaoReducaoZ = IIf(drd("No_ModoEmissaoReducaoZ") Is DBNull.Value, 0, drd("No_ModoEmissaoReducaoZ"))
                    .NoOrdemUsuario = IIf(drd("No_OrdemUsuario") Is DBNull.Value, 0, drd("No_OrdemUsuario"))
                    .NoSerie = IIf(drd("No_Serie") Is DBNull.Value, String.Empty, drd("No_Serie"))
                    .QtContOperacoes = IIf(drd("Qt_ContOperacoes") Is DBNull.Value, 0, drd("Qt_ContOperacoes"))
                    .QtContReducoes = IIf(drd("Qt_ContReducoes") Is DBNull.Value, 0, drd("Qt_ContReducoes"))
                    .TpT01 = IIf(drd("Tp_T01") Is DBNull.Value, 0, drd("Tp_T01"))
                    .TpT02 = IIf(drd("Tp_T02") Is DBNull.Value, 0, drd("Tp_T02"))
                    .TpT03 = IIf(drd("Tp_T03") Is DBNull.Value, 0, drd("Tp_T03"))
                    .TpT04 = IIf(drd("Tp_T04") Is DBNull.Value, 0, drd("Tp_T04"))
                    .TpT05 = IIf(drd("Tp_T05") Is DBNull.Value, 0, drd("Tp_T05"))
                    .TpT06 = IIf(drd("Tp_T06") Is DBNull.Value, 0, drd("Tp_T06"))
                    .TpT07 = IIf(drd("Tp_T07") Is DBNull.Value, 0, drd("Tp_T07"))
                    .TpT08 = IIf(drd("Tp_T08") Is DBNull.Value, 0, drd("Tp_T08"))
                    .TpT09 = IIf(drd("Tp_T09") Is DBNull.Value, 0, drd("Tp_T09"))
                    .TpT10 = IIf(drd("Tp_T10") Is DBNull.Value, 0, drd("Tp_T10"))
                    .TpT11 = IIf(drd("Tp_T11") Is DBNull.Value, 0, drd("Tp_T11"))
                    .TpT12 = IIf(drd("Tp_T12") Is DBNull.Value, 0, drd("Tp_T12"))
                    .TpT13 = IIf(drd("Tp_T13") Is DBNull.Value, 0, drd("Tp_T13"))
                    .TpT14 = IIf(drd("Tp_T14") Is DBNull.Value, 0, drd("Tp_T14"))
                    .TpT15 = IIf(drd("Tp_T15") Is DBNull.Value, 0, drd("Tp_T15"))
                    .TpT16 = IIf(drd("Tp_T16") Is DBNull.Value, 0, drd("Tp_T16"))
                    .TpT17 = IIf(drd("Tp_T17") Is DBNull.Value, 0, drd("Tp_T17"))
                    .TpT18 = IIf(drd("Tp_T18") Is DBNull.Value, 0, drd("Tp_T18"))
                    .TpT19 = IIf(drd("Tp_T19") Is DBNull.Value, 0, drd("Tp_T19"))
                    .TpT20 = IIf(drd("Tp_T20") Is DBNull.Value, 0, drd("Tp_T20"))
                    .VlAcrescimosICMS = IIf(drd("Vl_AcrescimosICMS") Is DBNull.Value, Nothing, drd("Vl_AcrescimosICMS"))
                    .VlAcrescimosISS = IIf(drd("Vl_AcrescimosISS") Is DBNull.Value, Nothing, drd("Vl_AcrescimosISS"))
                    .VlCancelamentosICMS = IIf(drd("Vl_CancelamentosICMS") Is DBNull.Value, Nothing, drd("Vl_CancelamentosICMS"))
                    .VlCancelamentosISS = IIf(drd("Vl_CancelamentosISS") Is DBNull.Value, Nothing, drd("Vl_CancelamentosISS"))
                    .VlDescontosICMS = IIf(drd("Vl_DescontosICMS") Is DBNull.Value, Nothing, drd("Vl_DescontosICMS"))
                    .VlDescontosISS = IIf(drd("Vl_DescontosISS") Is DBNull.Value, Nothing, drd("Vl_DescontosISS"))
                    .VlGTotalFinal = IIf(drd("Vl_GTotalFinal") Is DBNull.Value, Nothing, drd("Vl_GTotalFinal"))
                    .VlIsentasICMS = IIf(drd("Vl_IsentasICMS") Is DBNull.Value, Nothing, drd("Vl_IsentasICMS"))
                    .VlIsentasISS = IIf(drd("Vl_IsentasISS") Is DBNull.Value, Nothing, drd("Vl_IsentasISS"))
                    .VlNaoIncidenciaICMS = IIf(drd("Vl_NaoIncidenciaICMS") Is DBNull.Value, Nothing, drd("Vl_NaoIncidenciaICMS"))
                    .VlNaoIncidenciaISS = IIf(drd("Vl_NaoIncidenciaISS") Is DBNull.Value, Nothing, drd("Vl_NaoIncidenciaISS"))
                    .VlSubTribICMS = IIf(drd("Vl_SubTribICMS") Is DBNull.Value, Nothing, drd("Vl_SubTribICMS"))
                    .VlSubTribISS = IIf(drd("Vl_SubTribISS") Is DBNull.Value, Nothing, drd("Vl_SubTribISS"))
                    .VlT01 = IIf(drd("Vl_T01") Is DBNull.Value, Nothing, drd("Vl_T01"))
                    .VlT02 = IIf(drd("Vl_T02") Is DBNull.Value, Nothing, drd("Vl_T02"))
                    .VlT03 = IIf(drd("Vl_T03") Is DBNull.Value, Nothing, drd("Vl_T03"))
                    .VlT04 = IIf(drd("Vl_T04") Is DBNull.Value, Nothing, drd("Vl_T04"))
                    .VlT05 = IIf(drd("Vl_T05") Is DBNull.Value, Nothing, drd("Vl_T05"))
                    .VlT06 = IIf(drd("Vl_T06") Is DBNull.Value, Nothing, drd("Vl_T06"))
                    .VlT07 = IIf(drd("Vl_T07") Is DBNull.Value, Nothing, drd("Vl_T07"))
                    .VlT08 = IIf(drd("Vl_T08") Is DBNull.Value, Nothing, drd("Vl_T08"))
                    .VlT09 = IIf(drd("Vl_T09") Is DBNull.Value, Nothing, drd("Vl_T09"))
                    .VlT10 = IIf(drd("Vl_T10") Is DBNull.Value, Nothing, drd("Vl_T10"))
                    .VlT11 = IIf(drd("Vl_T11") Is DBNull.Value, Nothing, drd("Vl_T11"))
                    .VlT12 = IIf(drd("Vl_T12") Is DBNull.Value, Nothing, drd("Vl_T12"))
                    .VlT13 = IIf(drd("Vl_T13") Is DBNull.Value, Nothing, drd("Vl_T13"))
                    .VlT14 = IIf(drd("Vl_T14") Is DBNull.Value, Nothing, drd("Vl_T14"))
                    .VlT15 = IIf(drd("Vl_T15") Is DBNull.Value, Nothing, drd("Vl_T15"))
                    .VlT16 = IIf(drd("Vl_T16") Is DBNull.Value, Nothing, drd("Vl_T16"))
                    .VlT17 = IIf(drd("Vl_T17") Is DBNull.Value, Nothing, drd("Vl_T17"))
                    .VlT18 = IIf(drd("Vl_T18") Is DBNull.Value, Nothing, drd("Vl_T18"))
                    .VlT19 = IIf(drd("Vl_T19") Is DBNull.Value, Nothing, drd("Vl_T19"))
                    .VlT20 = IIf(drd("Vl_T20") Is DBNull.Value, Nothing, drd("Vl_T20"))
                    .VlTotalizadorAcrescimosNaoFiscais = IIf(drd("Vl_TotalizadorAcrescimosNaoFiscais") Is DBNull.Value, Nothing, drd("Vl_TotalizadorAcrescimosNaoFiscais"))
                    .VlTotalizadorCancelamentosNaoFiscais = IIf(drd("Vl_TotalizadorCancelamentosNaoFiscais") Is DBNull.Value, Nothing, drd("Vl_TotalizadorCancelamentosNaoFiscais"))
                    .VlTotalizadorDescontosNaoFiscais = IIf(drd("Vl_TotalizadorDescontosNaoFiscais") Is DBNull.Value, Nothing, drd("Vl_TotalizadorDescontosNaoFiscais"))
                    .VlTotalizadorSangria = IIf(drd("Vl_TotalizadorSangria") Is DBNull.Value, Nothing, drd("Vl_TotalizadorSangria"))
                    .VlTotalizadorSuprimento = IIf(drd("Vl_TotalizadorSuprimento") Is DBNull.Value, Nothing, drd("Vl_TotalizadorSuprimento"))
                    .DsT17 = IIf(drd("Ds_T17") Is DBNull.Value, String.Empty, drd("Ds_T17"))
                    .DsT18 = IIf(drd("Ds_T18") Is DBNull.Value, String.Empty, drd("Ds_T18"))
                    .DsT19 = IIf(drd("Ds_T19") Is DBNull.Value, String.Empty, drd("Ds_T19"))
                    .DsT20 = IIf(drd("Ds_T20") Is DBNull.Value, String.Empty, drd("Ds_T20"))
                    .NoCheckSum = IIf(drd("No_CheckSum") Is DBNull.Value, 0, drd("No_CheckSum"))
                End With
            End If
        Catch ex As Exception
            ' Rethrows without closing the connection, leaving that to the caller.
            Throw ex
        Finally
            ' Releases only the reader; the caller's connection stays open.
            If drd IsNot Nothing Then
                drd.Close()
            End If
        End Try
        ' Nothing when the reader had no row.
        Return oBO
    End Function

    ''' <summary>
    ''' Writes only the items whose FoiAtualizado is True, all inside one new transaction; items not
    ''' flagged are skipped without any call to the database. An empty list still opens and
    ''' completes an empty transaction.
    ''' </summary>
    Public Sub Salvar(ByRef ReducaoZBO As List(Of ReducaoZBO))
        Try
            ' Opened only so that _acessoPermitido can load the user; it is closed again before
            ' the transaction begins.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Closing here means the connection is opened again inside the TransactionScope below,
            ' where an ADO.NET connection enlists in the ambient transaction when it is opened.
            BDados.FecharConexao()
            ' RequiresNew starts a separate transaction even if the caller is already inside one,
            ' so this save commits or rolls back on its own, independent of any outer scope.
            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Items are written in list order; one failing item stops the loop, and the items
                ' after it are never attempted.
                For Each oReducaoZ In ReducaoZBO
                    If oReducaoZ.FoiAtualizado Then
                        ' Rebinding each object to this instance's BDados makes its _salvar run on
                        ' the connection opened inside the scope, even when the object was built
                        ' by another ReducaoZBP.
                        oReducaoZ.DefinirBDados(BDados)
                        oReducaoZ._salvar(False)
                    End If
                Next
                ' Reached only when every flagged item saved without an exception; if one threw,
                ' Complete is skipped and disposing the scope at End Using rolls back every item
                ' written earlier in this call.
                transacao.Complete()
            End Using
        Catch ex As Exception
            ' Rethrows after End Using has disposed the scope, so any rollback has already
            ' happened by the time the caller sees the exception.
            Throw ex
        Finally
            ' Closes the connection after the scope is gone, whether the save committed or rolled
            ' back.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Writes one object inside its own new transaction; unlike the list overload it does not look
    ''' at FoiAtualizado, so the object is always passed to _salvar.
    ''' </summary>
    Public Sub Salvar(ByRef ReducaoZBO As ReducaoZBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Same close-then-reopen step as the list overload, so the connection opened below
            ' enlists in the new scope.
            BDados.FecharConexao()
            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' The object is rebound to this instance's connection before saving, replacing
                ' whatever BDados it held.
                ReducaoZBO.DefinirBDados(BDados)
                ReducaoZBO._salvar(False)
                ' Skipped if _salvar throws, in which case disposing the scope rolls back the
                ' write.
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns a blank ReducaoZBO bound to this instance's BDados after an "Alterar" permission
    ''' check; nothing is written to the database. The connection is opened only for the check and
    ''' is closed by Finally even though the Return sits inside Try.
    ''' </summary>
    Public Function Novo() As ReducaoZBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The new object shares this instance's BDados, so a later Incluir or Salvar through
            ' this class writes it on the same connection wrapper.
            Return (New ReducaoZBO(BDados))
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one object under the "Incluir" check and returns the Integer that _incluir gives
    ''' back. No TransactionScope is created here, unlike Salvar and Excluir, so any transaction
    ''' handling is left to _incluir or to the caller.
    ''' </summary>
    Public Function Incluir(ByRef ReducaoZ As ReducaoZBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' Rebinding before the insert makes _incluir run on the connection this method just
            ' opened.
            ReducaoZ.DefinirBDados(BDados)
            Return ReducaoZ._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the Return value has been computed, so the connection is closed whether
            ' the insert succeeded or threw.
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one object under the "Alterar" check by calling _alterar on the open connection; as
    ''' with Incluir, no TransactionScope is created, so any transaction handling is left to
    ''' _alterar or to the caller.
    ''' </summary>
    Public Sub Alterar(ByRef ReducaoZ As ReducaoZBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' Binds the object to this instance's connection before _alterar runs.
            ReducaoZ.DefinirBDados(BDados)
            ReducaoZ._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection whether _alterar succeeded or threw.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list, with no FoiAtualizado filter, inside one new transaction; if
    ''' any deletion throws, the ones already done in this call are rolled back when the scope is
    ''' disposed.
    ''' </summary>
    Public Sub Excluir(ByRef ReducaoZBO As List(Of ReducaoZBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            ' Closed so that the reopen inside the scope below enlists the connection in the new
            ' transaction.
            BDados.FecharConexao()
            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Items are deleted in list order; a failure stops the loop and leaves the
                ' remaining items untouched.
                For Each ReducaoZ In ReducaoZBO
                    ReducaoZ.DefinirBDados(BDados)
                    ReducaoZ._excluir()
                Next
                ' Reached only when every item was deleted without an exception.
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes one object inside its own new transaction under the "Excluir" check, using the same
    ''' close-and-reopen sequence as the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef ReducaoZBO As ReducaoZBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Binds the object to this instance's connection so _excluir runs inside the
                ' scope.
                ReducaoZBO.DefinirBDados(BDados)
                ReducaoZBO._excluir()
                ' Skipped if _excluir throws, so the deletion is rolled back on dispose.
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Loads the user through Contexto._obterUsuario on the open BDados, which is why every public
    ''' caller opens the connection first. It then returns True for each of the five names in the
    ''' Case list and throws for any other name, so it never returns False; the "not permitted"
    ''' branches in the callers are only reached if a Case here is changed to return False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        ' The user is looked up on every check, so each permission test costs one lookup through
        ' BDados even though the result is not used to choose the return value.
        Dim oUsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        Select Case dsMetodo
            Case "Consultar"
                Return True
            Case "Incluir"
                Return True
            Case "Alterar"
                Return True
            Case "Excluir"
                Return True
            Case "Impremir"
                Return True
            Case Else
                ' Example: passing "Listar" matches no Case and throws with the text "O usuário
                ' não tem permissão para modulo  : Listar procure o suporte técnico", formed by
                ' appending the support note to the method name before formatting.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
    End Function
End Class
