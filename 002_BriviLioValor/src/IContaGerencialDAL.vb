Imports System.Data.Common
''' <summary>
''' Contract for ContaGerencial records keyed by CdContaGerencial with CdPessoaUsuaria, combining
''' lookup, write and checksum members with reporting readers and lançamento helpers. The reporting
''' readers take the user and a DtInIcial/DtInFinal range ByVal and return a DbDataReader, which the
''' caller must close or dispose. They come in tree-view, per-level and totalised forms, each
''' offered for contas and for receita/despesa with matching parameter lists.
''' </summary>
Public Interface IContaGerencialDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' IcFolha defaults to -1 rather than 0, so an explicit 0 can be told apart from an omitted
    ''' argument. The other numeric filters default to 0 and NmContaGerencial to an empty string.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdContaGerencial As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NmContaGerencial As String = "", Optional ByVal NoNivel As Integer = 0, Optional ByVal IcFolha As Integer = -1) As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados, ByRef CdContaGerencial As Integer, ByRef CdPessoaUsuaria As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ContaGerencialBO As ContaGerencialBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ContaGerencialBO As ContaGerencialBO)

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdContaGerencial As Integer, ByRef CdPessoaUsuaria As Integer)

    Function _existe(ByRef BDados As BancoDeDados, ByRef CdContaGerencial As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdContaGerencial As Integer, ByRef CdPessoaUsuaria As Integer) As Integer

    ''' <summary>
    ''' Takes the user ByVal and returns a Boolean, unlike _saldoDiarioContaGerencial below, which
    ''' takes the same argument but returns nothing.
    ''' </summary>
    Function _atualizaSaldoContaGerencialComStoreProcedure(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) As Boolean

    Sub _saldoDiarioContaGerencial(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer)

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ContaGerencialBO As ContaGerencialBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ContaGerencialBO As ContaGerencialBO) As Boolean

    Function _consultarContasTreeView(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInIcial As Date, ByVal DtInFinal As Date) As DbDataReader

    ''' <summary>
    ''' DsNivel is a String alongside three Integer level codes, CdNivel1 to CdNivel3.
    ''' _consultarReceitaDespesa repeats this exact parameter list, so a caller can switch between
    ''' the two readers without changing its arguments.
    ''' </summary>
    Function _consultarContas(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInIcial As Date, ByVal DtInFinal As Date, ByVal DsNivel As String, ByVal CdNivel1 As Integer, ByVal CdNivel2 As Integer, ByVal CdNivel3 As Integer) As DbDataReader

    Function _consultarContasTotalizadas(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInIcial As Date, ByVal DtInFinal As Date, ByVal VlValor As Decimal, ByVal DsDescricao As String) As DbDataReader

    Function _consultarReceitaDespesaTreeView(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInIcial As Date, ByVal DtInFinal As Date) As DbDataReader

    Function _consultarReceitaDespesa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInIcial As Date, ByVal DtInFinal As Date, ByVal DsNivel As String, ByVal CdNivel1 As Integer, ByVal CdNivel2 As Integer, ByVal CdNivel3 As Integer) As DbDataReader

    Function _consultarReceitaDespesaTotalizadas(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInIcial As Date, ByVal DtInFinal As Date, ByVal VlValor As Decimal, ByVal DsDescricao As String) As DbDataReader

    Function _consultarContaGerencialDespesas(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) As DbDataReader

    ''' <summary>
    ''' These three members share the user and NoReceita pair passed ByRef, so an implementation may
    ''' write back to either variable. _somarLancamentoContaGerencial returns its result as a
    ''' Decimal.
    ''' </summary>
    Sub _excluirLancamentoContaGerencial(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoReceita As Integer)

    Sub _incluirLancamentoContaGerencial(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoReceita As Integer)

    Function _somarLancamentoContaGerencial(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoReceita As Integer) As Decimal

End Interface
