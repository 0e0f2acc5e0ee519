' Declares data access for sales-point stock rows, keyed by employee, user, product, opening date
' and a sequential number. The sequential number is a Byte, so a given combination of the other
' four parts can have at most 256 distinct values. The read members return a DbDataReader and the
' write members take the business object. The PAF region adds a checksum-number lookup plus
' checksum update and validation at record and table level.
Imports System
Imports System.Data.Common

Public Interface IEstoquePVDAL

#Region " IdentificadorIdentificador "

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

#End Region

#Region " Métodos do CRUD "

    ''' <summary>
    ''' The code filters default to 0 and DtAbertura defaults to the Date type's default value. An
    ''' explicit NoSequencial of 0 therefore looks the same as an omitted one.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional CdFuncionario As Integer = 0, _
                        Optional CdPessoaUsuaria As Integer = 0, _
                        Optional CdProduto As Integer = 0, _
                        Optional DtAbertura As Date = Nothing, _
                        Optional NoSequencial As Byte = 0) As DbDataReader

    ''' <summary>
    ''' This contract puts CdFuncionario before CdPessoaUsuaria in the key. Because both are
    ''' Integer, swapping them in a positional call compiles but addresses another row.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, _
                    ByRef CdFuncionario As Integer,
                    ByRef CdPessoaUsuaria As Integer, _
                    ByRef CdProduto As Integer, _
                    ByRef DtAbertura As Date, _
                    ByRef NoSequencial As Byte) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef EstoquePVBO As EstoquePVBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef EstoquePVBO As EstoquePVBO)

    ''' <summary>
    ''' Uses the same five-part key order as _obter.
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados, _
                 ByRef CdFuncionario As Integer,
                 ByRef CdPessoaUsuaria As Integer, _
                 ByRef CdProduto As Integer, _
                 ByRef DtAbertura As Date, _
                 ByRef NoSequencial As Byte)

#End Region

#Region " Métodos de verificação de existência de um registro "

    ''' <summary>
    ''' Retorna true ou false indicando se o Registro existe ou não no Banco de Dados
    ''' </summary>
    ''' <param name="BDados">Conexão com o Banco que será consultado/alterado/excluido</param>
    ''' <param name="CdFuncionario">Id do Registro</param>
    ''' <param name="CdPessoaUsuaria">Id do Registro</param>
    ''' <param name="CdProduto">Id do Registro</param>
    ''' <param name="DtAbertura">Id do Registro</param>
    ''' <param name="NoSequencial">Id do Registro</param>
    ''' <returns>Boolean</returns>
    Function _existe(ByRef BDados As BancoDeDados, _
                     ByRef CdFuncionario As Integer,
                     ByRef CdPessoaUsuaria As Integer, _
                     ByRef CdProduto As Integer, _
                     ByRef DtAbertura As Date, _
                     ByRef NoSequencial As Byte) As Boolean


#End Region

#Region " PAF "

    ''' <summary>
    ''' Takes the same five key parts as _existe and returns an Integer.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                      ByRef CdFuncionario As Integer,
                      ByRef CdPessoaUsuaria As Integer, _
                      ByRef CdProduto As Integer, _
                      ByRef DtAbertura As Date, _
                      ByRef NoSequencial As Byte) As Integer

    ''' <summary>
    ''' Receives the business object ByRef rather than the five key parts.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
                                        ByRef EstoquePVBO As EstoquePVBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    ''' <summary>
    ''' Checks the whole table, so it needs only the connection.
    ''' </summary>
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
                                           ByRef EstoquePVBO As EstoquePVBO) As Boolean

#End Region

End Interface
