' Declares data access for physical fuel stock rows, keyed by user, reference date and tank
' number. The tank number is a Byte, so it ranges from 0 to 255. The read members return a
' DbDataReader and the write members take the business object. The PAF region adds a
' checksum-number lookup plus checksum update and validation at record and table level.
Imports System
Imports System.Data.Common

Public Interface IEstoqueFisicoCombustivelPAFDAL

#Region " IdentificadorIdentificador "

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

#End Region

#Region " Métodos do CRUD "

    ''' <summary>
    ''' The code and tank filters default to 0 and DtReferencia defaults to the Date type's default
    ''' value. A tank filter of 0 therefore cannot be told apart from an omitted one.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional CdPessoaUsuaria As Integer = 0, _
                        Optional DtReferencia As Date = Nothing, _
                        Optional NoTanque As Byte = 0) As DbDataReader

    ''' <summary>
    ''' The key has three parts and must be given in the order user, date, tank.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, _
                    ByRef CdPessoaUsuaria As Integer, _
                    ByRef DtReferencia As Date, _
                    ByRef NoTanque As Byte) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef EstoqueFisicoCombustivelPAFBO As EstoqueFisicoCombustivelPAFBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef EstoqueFisicoCombustivelPAFBO As EstoqueFisicoCombustivelPAFBO)

    ''' <summary>
    ''' Uses the same key order as _obter.
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados, _
                 ByRef CdPessoaUsuaria As Integer,
                 ByRef DtReferencia As Date,
                 ByRef NoTanque As Byte)

#End Region

#Region " Métodos de verificação de existência de um registro "

    ''' <summary>
    ''' Retorna true ou false indicando se o Registro existe ou não no Banco de Dados
    ''' </summary>
    ''' <param name="BDados">Conexão com o Banco que será consultado/alterado/excluido</param>
    ''' <param name="CdPessoaUsuaria">Id do Registro</param>
    ''' <param name="DtReferencia">Id do Registro</param>
    ''' <returns>Boolean</returns>
    Function _existe(ByRef BDados As BancoDeDados, _
                     ByRef CdPessoaUsuaria As Integer, _
                     ByRef DtReferencia As Date, _
                     ByRef NoTanque As Byte) As Boolean

#End Region

#Region " PAF "

    ''' <summary>
    ''' Takes the same three key parts as _existe and returns an Integer.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                      ByRef CdPessoaUsuaria As Integer, _
                      ByRef DtReferencia As Date, _
                      ByRef NoTanque As Byte) As Integer

    ''' <summary>
    ''' Receives the business object ByRef, so the row it concerns is identified by that object's
    ''' values.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
                                        ByRef EstoqueFisicoCombustivelPAFBO As EstoqueFisicoCombustivelPAFBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    ''' <summary>
    ''' Returns a Boolean for the whole table and needs only the connection.
    ''' </summary>
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    ''' <summary>
    ''' Returns a Boolean for the single object passed in.
    ''' </summary>
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
                                           ByRef EstoqueFisicoCombustivelPAFBO As EstoqueFisicoCombustivelPAFBO) _
                                           As Boolean

#End Region

End Interface
