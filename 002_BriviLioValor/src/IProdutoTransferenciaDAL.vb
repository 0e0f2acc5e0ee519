' Declares data access for product transfer records that pair a CdProdutoBaixa with a
' CdProdutoEntrada for each user: a filtered query, keyed reads, insert, update, delete and
' existence checks, plus PAF checksum upkeep for each record and for the whole table. Every member
' takes BancoDeDados by reference first.
Imports System.Data.Common

Partial Public Interface IProdutoTransferenciaDAL

#Region "    Metodos Crud"
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' The filters are Optional and follow the key order. The caller must close the returned
    ''' DbDataReader.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProdutoBaixa As Integer = 0, Optional ByVal CdProdutoEntrada As Integer = 0) As DbDataReader
    ''' <summary>
    ''' The key is CdPessoaUsuaria, CdProdutoBaixa, CdProdutoEntrada. Both product codes are
    ''' Integers, so passing them swapped compiles and addresses the reverse pair, which is a
    ''' different record.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProdutoBaixa As Integer, ByRef CdProdutoEntrada As Integer) As DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ProdutoTransferenciaBO As ProdutoTransferenciaBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ProdutoTransferenciaBO As ProdutoTransferenciaBO)
    ''' <summary>
    ''' Uses the same key order as _obter, so the same risk from swapped arguments applies here, in
    ''' _existe and in _obterNoCheckSum.
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProdutoBaixa As Integer, ByRef CdProdutoEntrada As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProdutoBaixa As Integer, ByRef CdProdutoEntrada As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProdutoBaixa As Integer, ByRef CdProdutoEntrada As Integer) As Integer
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ProdutoTransferenciaBO As ProdutoTransferenciaBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    ''' <summary>
    ''' The table-level validation needs only BDados, while the record-level one takes a
    ''' ProdutoTransferenciaBO. Both return their result as a Boolean.
    ''' </summary>
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ProdutoTransferenciaBO As ProdutoTransferenciaBO) As Boolean
#End Region

End Interface
