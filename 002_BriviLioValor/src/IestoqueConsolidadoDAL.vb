' Declares data access for consolidated stock rows, keyed by user, product and reference date. The
' read members return a DbDataReader. Inclusion, alteration and the record-checksum members take
' the business object, while exclusion, existence and the checksum-number lookup take the three
' key parts. The table checksum members need only the connection.
Imports System
Imports System.Data.Common

Public Interface IEstoqueConsolidadoDAL

#Region " IdentificadorIdentificador "

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

#End Region

#Region " Métodos do CRUD "

    ''' <summary>
    ''' The code filters default to 0 and DtReferencia defaults to the Date type's default value. An
    ''' explicit zero code or default date is therefore indistinguishable from an omitted filter.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional CdPessoaUsuaria As Integer = 0, _
                        Optional CdProduto As Integer = 0, _
                        Optional DtReferencia As Date = Nothing) As DbDataReader

    ''' <summary>
    ''' The reference date is part of the identity, so one user and product can have a separate row
    ''' for each reference date.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, _
                    ByRef CdPessoaUsuaria As Integer, _
                    ByRef CdProduto As Integer, _
                    ByRef DtReferencia As Date) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef EstoqueConsolidadoBO As EstoqueConsolidadoBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef EstoqueConsolidadoBO As EstoqueConsolidadoBO)

    Sub _excluir(ByRef BDados As BancoDeDados, _
                 ByRef CdPessoaUsuaria As Integer, _
                 ByRef CdProduto As Integer, _
                 ByRef DtReferencia As Date)

#End Region

#Region " Métodos de verificação de existência de um registro "

    ''' <summary>
    ''' Retorna true ou false indicando se o Registro existe ou não no Banco de Dados
    ''' </summary>
    ''' <param name="BDados">Conexão com o Banco que será consultado/alterado/excluido</param>
    ''' <param name="CdPessoaUsuaria">Id do Registro</param>
    ''' <param name="CdProduto">Id do Registro</param>
    ''' <param name="DtReferencia">Id do Registro</param>
    ''' <returns>Boolean</returns>
    Function _existe(ByRef BDados As BancoDeDados, _
                     ByRef CdPessoaUsuaria As Integer, _
                     ByRef CdProduto As Integer, _
                     ByRef DtReferencia As Date) As Boolean

#End Region

#Region " PAF "

    ''' <summary>
    ''' Takes the same three key parts, in the same order, as _obter and _existe.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                     ByRef CdPessoaUsuaria As Integer, _
                     ByRef CdProduto As Integer, _
                     ByRef DtReferencia As Date) As Integer

    ''' <summary>
    ''' Receives the business object ByRef; the row it concerns comes from that object's values.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
                                        ByRef EstoqueConsolidadoBO As EstoqueConsolidadoBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    ''' <summary>
    ''' Checks the whole table, so the only argument it takes is the connection.
    ''' </summary>
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    ''' <summary>
    ''' The record-level check returns a Boolean for the object it is given.
    ''' </summary>
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
                                           ByRef EstoqueConsolidadoBO As EstoqueConsolidadoBO) As Boolean

#End Region

End Interface
