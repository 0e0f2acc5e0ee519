' Declares the data-access contract for records keyed by CdPessoaUsuaria, CdProduto and
' DtReferencia. _obter, _excluir, _existe and _obterNoCheckSum take that key by reference, while
' _incluir and _alterar take the whole ObservacaoInventarioEstoqueBO. The PAF checksum members
' follow the same four-signature pattern as the other DAL interfaces.
Imports System.Data.Common

Public Interface IObservacaoInventarioEstoqueDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Omitted filters arrive as 0, or as Nothing for DtReferencia, which a Date holds as
    ''' DateTime.MinValue. An implementation cannot tell these from the same defaults passed
    ''' explicitly.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional CdPessoaUsuaria As Integer = 0, Optional CdProduto As Integer = 0, Optional DtReferencia As Date = Nothing) As DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtReferencia As Date) As DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ObservacaoInventarioEstoqueBO As ObservacaoInventarioEstoqueBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ObservacaoInventarioEstoqueBO As ObservacaoInventarioEstoqueBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtReferencia As Date)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtReferencia As Date) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtReferencia As Date) As Integer
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ObservacaoInventarioEstoqueBO As ObservacaoInventarioEstoqueBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ObservacaoInventarioEstoqueBO As ObservacaoInventarioEstoqueBO) As Boolean

End Interface
