' Declares data access for payroll events assigned to employees, keyed by event, payroll, employee
' and user. _consultar can also filter by links to a receivable, a management account, expense
' items and receipts. Extra members return an Integer for one receivable, a Decimal total for one
' payroll, and an Object that answers whether an expense may be altered or deleted. The PAF region
' holds the checksum-number lookup plus checksum update and validation at record and table level.
Imports System
Imports System.Data.Common
Public Interface IEventoFolhaDePagamentoFuncionarioDAL

#Region " IdentificadorIdentificador "

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

#End Region

#Region " Métodos do CRUD "

    ''' <summary>
    ''' Nine optional Integer filters all default to 0. Because they share one type, a positional
    ''' mistake still compiles, which makes named arguments the dependable way to set a single
    ''' filter.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional CdContaAReceber As Integer = 0, _
                        Optional CdContaGerencial As Integer = 0, _
                        Optional CdEventoFolhaDePagamento As Integer = 0, _
                        Optional CdFolhaDePagamento As Integer = 0, _
                        Optional CdFuncionario As Integer = 0, _
                        Optional CdPessoaUsuaria As Integer = 0, _
                        Optional CdSeqDespesa As Integer = 0, _
                        Optional NoItemDespesa As Integer = 0, _
                        Optional NoRecebimento As Integer = 0) As DbDataReader

    ''' <summary>
    ''' All four key parts are Integer, so swapping two of them in a positional call compiles and
    ''' silently addresses another row. The declared order must be kept.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, _
                    ByRef CdEventoFolhaDePagamento As Integer, _
                    ByRef CdFolhaDePagamento As Integer, _
                    ByRef CdFuncionario As Integer, _
                    ByRef CdPessoaUsuaria As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef EventoFolhaDePagamentoFuncionarioBO As EventoFolhaDePagamentoFuncionarioBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef EventoFolhaDePagamentoFuncionarioBO As EventoFolhaDePagamentoFuncionarioBO)

    ''' <summary>
    ''' Uses the same four-part key order as _obter; the receivable, account and expense links play
    ''' no part in identifying the row.
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados, _
                 ByRef CdEventoFolhaDePagamento As Integer, _
                 ByRef CdFolhaDePagamento As Integer, _
                 ByRef CdFuncionario As Integer, _
                 ByRef CdPessoaUsuaria As Integer)

#End Region

#Region " Métodos de verificação de existência de um registro "

    ''' <summary>
    ''' Retorna true ou false indicando se o Registro existe ou não no Banco de Dados
    ''' </summary>
    ''' <param name="BDados">Conexão com o Banco que será consultado/alterado/excluido</param>
    ''' <param name="CdEventoFolhaDePagamento">Id do Registro</param>
    ''' <param name="CdFolhaDePagamento">Id do Registro</param>
    ''' <param name="CdFuncionario">Id do Registro</param>
    ''' <param name="CdPessoaUsuaria">Id do Registro</param>
    ''' <returns>Boolean</returns>
    Function _existe(ByRef BDados As BancoDeDados, _
                     ByRef CdEventoFolhaDePagamento As Integer, _
                     ByRef CdFolhaDePagamento As Integer, _
                     ByRef CdFuncionario As Integer, _
                     ByRef CdPessoaUsuaria As Integer) As Boolean


#End Region

#Region " PAF "

    ''' <summary>
    ''' Takes the same four key parts as _existe and returns an Integer.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                      ByRef CdEventoFolhaDePagamento As Integer, _
                      ByRef CdFolhaDePagamento As Integer, _
                      ByRef CdFuncionario As Integer, _
                      ByRef CdPessoaUsuaria As Integer) As Integer

    ''' <summary>
    ''' Takes the user and the receivable by value and returns an Integer. This is the same
    ''' CdContaAReceber that _consultar accepts as a filter.
    ''' </summary>
    Function _obterQtRecebimento(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdContaAReceber As Integer) As Integer

    ''' <summary>
    ''' Returns a Decimal, so amounts keep exact decimal precision. Its parameters are ByRef, while
    ''' the neighbouring extra members take theirs by value.
    ''' </summary>
    Function _obterTotalDaDespesaNoEventoFolhaDePagamentoFuncionario(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdFolhaDePagamento As Integer) As Decimal

    ''' <summary>
    ''' Returns an Object, so callers must test its type before casting the result. When
    ''' CdFuncionario is omitted, the implementation receives 0 for it.
    ''' </summary>
    Function _validarAlteracaoExclusaoDaDespesa(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdFolhaDePagamento As Integer, _
                                                Optional CdFuncionario As Integer = 0) As Object

    ''' <summary>
    ''' Receives the whole business object ByRef rather than a key.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
                                        ByRef EventoFolhaDePagamentoFuncionarioBO As EventoFolhaDePagamentoFuncionarioBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
                                           ByRef EventoFolhaDePagamentoFuncionarioBO As EventoFolhaDePagamentoFuncionarioBO) As Boolean

#End Region

End Interface
