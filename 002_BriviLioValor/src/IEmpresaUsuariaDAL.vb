' Declares the data-access contract for records keyed by CdPessoaUsuaria alone, with CRUD and
' checksum calls. It also groups per-CdPessoaUsuaria operations: Boolean flags and actions, four
' Subs that update Kardex data over a DtInicial to DtFinal window, readers over the same window,
' closing dates and a database number. The Imports only bring namespaces into scope for this file.
Imports System.ServiceModel
Imports System.Transactions

''' <summary>
''' The key is only CdPessoaUsuaria, so _obter, _existe and _excluir each take a single ByRef
''' Integer.
''' </summary>
Public Interface IEmpresaUsuariaDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Int32 = 0) As Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef EmpresaUsuariaBO As EmpresaUsuariaBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef EmpresaUsuariaBO As EmpresaUsuariaBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Integer

    ''' <summary>
    ''' Returns an Integer rather than a Boolean.
    ''' </summary>
    Function _verificarSeExigidoPAFECF(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Integer

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef EmpresaUsuariaBO As EmpresaUsuariaBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef EmpresaUsuariaBO As EmpresaUsuariaBO) As Boolean

    Function _existeControleResponsabilidadePorTrocaTurno(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32) As Boolean

    Function _existeControleResponsabilidadePorDesbloqueioDeBico(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32) As Boolean

    ''' <summary>
    ''' The only member here that takes CdCliente instead of CdPessoaUsuaria.
    ''' </summary>
    Function _obterMonitoramento(ByRef BDados As BancoDeDados, ByVal CdCliente As Int32) As Data.Common.DbDataReader

    ''' <summary>
    ''' The four Kardex update Subs share one signature: CdPessoaUsuaria plus a DtInicial/DtFinal
    ''' range typed System.DateTime, which VB treats as the same type as Date.
    ''' </summary>
    Sub _atualizarIcmsStDoKardexDeItemNotaEntrada(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As System.DateTime, ByVal DtFinal As System.DateTime)

    Sub _atualizarClassificacaoFiscalProdutoDeIcmsStDoKardex(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As System.DateTime, ByVal DtFinal As System.DateTime)

    Sub _atualizarIcmsStDoKardexDeItemCupomFiscal(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As System.DateTime, ByVal DtFinal As System.DateTime)

    Sub _atualizarIcmsStDoKardexDeItemNotaSaida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As System.DateTime, ByVal DtFinal As System.DateTime)

    Function _consultarEstoqueCST(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As System.DateTime, ByVal DtFinal As System.DateTime) As Data.Common.DbDataReader

    Function _consultarIntegracaoAserco(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As System.DateTime, ByVal DtFinal As System.DateTime) As Data.Common.DbDataReader

    ''' <summary>
    ''' DateTime is a value type and cannot be null. If an implementation returns Nothing, the
    ''' caller receives Date.MinValue, so that is the value to test for.
    ''' </summary>
    Function _obterDataDoUltimoFechamento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) As System.DateTime

    Function _obterDataDoUltimoFechamentoFiscal(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) As System.DateTime

    ''' <summary>
    ''' Takes only CdPessoaUsuaria and returns a Boolean, the same shape as the next function.
    ''' </summary>
    Function _bloqueiaAutomaticamenteCreditoClienteEmAtraso(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) As Boolean

    Function _calcularVendaMediaDeProdutosUltimos30Dias(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) As Boolean

    Function _obterNumeroDoBancoDeDados(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) As Int32
End Interface
