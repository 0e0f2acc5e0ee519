''' <summary>
''' Declares the data-access contract for records keyed by CdDescontoFidelidadeAdministradora and
''' CdPessoaUsuaria. Besides the usual CRUD calls, it offers lookups that take either a CdTipoNF and
''' NoNota pair or a CdAbastecimento. It also offers an Integer count for a DsCPFCliente at a given
''' date.
''' </summary>
Public Interface IDescontoFidelidadeAdministradoraDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' All twelve filters are optional. Numbers default to 0, strings to empty and dates to
    ''' #12:00:00 AM#, which in VB equals Date.MinValue, so an explicit zero, empty string or
    ''' minimum date looks the same as an omitted filter.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdDescontoFidelidadeAdministradora As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal CdProgramaFidelidadeAdministradora As Int32 = 0, Optional ByVal DsCPFCliente As String = "", Optional ByVal DsIdentificacaoVenda As String = "", Optional ByVal DtDescontoFidelidadeAdministradora As Date = #12:00:00 AM#, Optional ByVal NoStatus As Int32 = 0, Optional ByVal CdTipoNF As Int32 = 0, Optional ByVal NoNota As Int32 = 0, Optional ByVal CdAbastecimento As Int32 = 0, Optional ByVal DtInicial As Date = #12:00:00 AM#, Optional ByVal DtFinal As Date = #12:00:00 AM#) As Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdDescontoFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer) As Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef DescontoFidelidadeAdministradoraBO As DescontoFidelidadeAdministradoraBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef DescontoFidelidadeAdministradoraBO As DescontoFidelidadeAdministradoraBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdDescontoFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdDescontoFidelidadeAdministradora As Int32, ByRef CdPessoaUsuaria As Int32) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdDescontoFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer) As Integer

    ''' <summary>
    ''' Returns a String, and lets the caller supply any subset of CdTipoNF, NoNota and
    ''' CdAbatecimento, each defaulting to 0.
    ''' </summary>
    Function _verificarSeExisteValidarCodigoParaNotaOuAbastecimentoEmAndamento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, Optional ByVal CdTipoNF As Int32 = 0, Optional ByVal NoNota As Int32 = 0, Optional ByVal CdAbatecimento As Int32 = 0) As String

    ''' <summary>
    ''' Here every argument is required, unlike the optional ones in the check above, and the result
    ''' is a reader rather than text.
    ''' </summary>
    Function _consultarDescontoFidelidadeAdministradoraEmAndamento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal CdProgramaFidelidadeAdministradora As Int32, ByVal CdTipoNF As Int32, ByVal NoNota As Int32, ByVal CdAbastecimento As Int32) As Data.Common.DbDataReader

    ''' <summary>
    ''' Takes no CdPessoaUsuaria, so its arguments do not narrow the lookup to one user code.
    ''' IcIncluirDia is a plain Boolean switch, and the result is a single Integer.
    ''' </summary>
    Function _obterDescontoPorMesOuDiaPorCPF(ByRef BDados As BancoDeDados, ByVal DsCPFCliente As String, ByVal DtConsulta As Date, ByVal IcIncluirDia As Boolean) As Integer
End Interface
