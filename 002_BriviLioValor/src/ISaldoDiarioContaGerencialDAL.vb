''' <summary>
''' Declares data access for daily balances of a CdContaGerencial account, keyed by three parts:
''' account, CdPessoaUsuaria and DtLancamento. Besides the standard query, read, write, existence
''' and checksum members, it adds PAF checksum routines that work at two levels, one record and the
''' whole table. Readers are returned open to the caller.
''' </summary>
Public Interface ISaldoDiarioContaGerencialDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' DtLancamento defaults to Nothing, which for a VB Date is DateTime.MinValue, not a null
    ''' value.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional ByVal CdContaGerencial As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtLancamento As Date = Nothing) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' Key order is CdContaGerencial, CdPessoaUsuaria, DtLancamento, and the same order is repeated
    ''' by _excluir, _existe and _obterNoCheckSum.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdContaGerencial As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtLancamento As Date) As System.Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef SaldoDiarioContaGerencialBO As SaldoDiarioContaGerencialBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef SaldoDiarioContaGerencialBO As SaldoDiarioContaGerencialBO)
    ''' <summary>
    ''' The date is part of the key, so any time-of-day part on DtLancamento becomes part of the
    ''' value sent.
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdContaGerencial As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtLancamento As Date)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdContaGerencial As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtLancamento As Date) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdContaGerencial As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtLancamento As Date) As Integer

    '***************************************
    'Métodos utilizados no Controlador do PAF
    '***************************************
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef SaldoDiarioContaGerencialBO As SaldoDiarioContaGerencialBO)
    ''' <summary>
    ''' Takes only the connection, so it acts at table level and not on any single record.
    ''' </summary>
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    ''' <summary>
    ''' Table-level counterpart of the per-record validation; returns a single Boolean for the
    ''' table.
    ''' </summary>
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    ''' <summary>
    ''' Takes the whole business object, so every field the record checksum covers must already be
    ''' filled in.
    ''' </summary>
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
     ByRef SaldoDiarioContaGerencialBO As SaldoDiarioContaGerencialBO) As Boolean
End Interface
