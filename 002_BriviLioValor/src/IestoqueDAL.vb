' Declares data access for stock movement rows, keyed by user, product, kardex type and movement
' date. Here _consultarIdentificador is placed inside the CRUD region. Beyond CRUD and an
' existence check, it returns readers for the _registro88STES and _registro88EAN records and for
' ICMS stock data, plus a per-product quantity as a Decimal.
Imports System
Imports System.Data.Common

Public Interface IEstoqueDAL

#Region " Métodos do CRUD "

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' Each filter defaults to 0 or to the Date type's default value, so an omitted filter reaches
    ''' the implementation as exactly that value.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional CdPessoaUsuaria As Integer = 0, _
                        Optional CdProduto As Integer = 0, _
                        Optional CdTipoKardex As Integer = 0, _
                        Optional DtMovimento As Date = Nothing) As DbDataReader

    ''' <summary>
    ''' The key has four parts; CdTipoKardex sits between the product and the date, and positional
    ''' callers must keep that order.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, _
                    ByRef CdPessoaUsuaria As Integer, _
                    ByRef CdProduto As Integer, _
                    ByRef CdTipoKardex As Integer, _
                    ByRef DtMovimento As Date) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef EstoqueBO As EstoqueBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef EstoqueBO As EstoqueBO)

    Sub _excluir(ByRef BDados As BancoDeDados, _
                 ByRef CdPessoaUsuaria As Integer, _
                 ByRef CdProduto As Integer, _
                 ByRef CdTipoKardex As Integer, _
                 ByRef DtMovimento As Date)

#End Region

#Region " Métodos de verificação de existência de um registro "

    ''' <summary>
    ''' Retorna true ou false indicando se o Registro existe ou não no Banco de Dados
    ''' </summary>
    ''' <param name="BDados">Conexão com o Banco que será consultado/alterado/excluido</param>
    ''' <param name="CdPessoaUsuaria">Id do Registro</param>
    ''' <param name="CdProduto">Id do Registro</param>
    ''' <param name="CdTipoKardex">Id do Registro</param>
    ''' <param name="DtMovimento">Id do Registro</param>
    ''' <returns>Boolean</returns>
    Function _existe(ByRef BDados As BancoDeDados, _
                     ByRef CdPessoaUsuaria As Integer, _
                     ByRef CdProduto As Integer, _
                     ByRef CdTipoKardex As Integer,
                     ByRef DtMovimento As Date) As Boolean


#End Region

#Region " PAF "

    ''' <summary>
    ''' Takes the same four-part key as _existe and returns an Integer.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                     ByRef CdPessoaUsuaria As Integer, _
                     ByRef CdProduto As Integer, _
                     ByRef CdTipoKardex As Integer, _
                     ByRef DtMovimento As Date) As Integer

    ''' <summary>
    ''' Takes a single stock date, while the EAN and ICMS readers take a start date and an end date.
    ''' </summary>
    Function _registro88STES(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtEstoque As Date) As DbDataReader

    ''' <summary>
    ''' Selects by user within the window given by DtInicial and DtFinal, and returns a reader over
    ''' those rows.
    ''' </summary>
    Function _registro88EAN(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicial As Date, DtFinal As Date) As DbDataReader

    ''' <summary>
    ''' Has the same user and date-window signature as _registro88EAN.
    ''' </summary>
    Function _regisIcmsStdoEstoque(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicial As Date, DtFinal As Date) As DbDataReader

    ''' <summary>
    ''' Returns a Decimal rather than a reader, so fractional quantities are kept. It takes no date,
    ''' so its result is not tied to any period.
    ''' </summary>
    Function _contultarEstoquePorProduto(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdProduto As Integer) As Decimal

#End Region

End Interface
