' Declares data access for LMC stock rows keyed by user, product, LMC date and tank number. The
' tank number is a Byte, so it ranges from 0 to 255. Besides per-row CRUD, an existence check and
' record-level and table-level checksum members, it has two extra members that are scoped only by
' user and LMC date. Those two take the user and date by value, whereas the per-row members take
' their key parts ByRef.
Imports System
Imports System.Data.Common
Public Interface IEstoqueLMCDAL

#Region " IdentificadorIdentificador "

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

#End Region

#Region " Métodos do CRUD "

    ''' <summary>
    ''' The code and tank filters default to 0 and DtLmc defaults to the Date type's default value.
    ''' A tank filter of 0 therefore cannot be told apart from an omitted one.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional CdPessoaUsuaria As Integer = 0, _
                        Optional CdProduto As Integer = 0, _
                        Optional DtLmc As Date = Nothing, _
                        Optional NoTanque As Byte = 0) As DbDataReader

    ''' <summary>
    ''' All four key parts are needed to address one row, and they must be given in the order user,
    ''' product, date, tank.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, _
                    ByRef CdPessoaUsuaria As Integer, _
                    ByRef CdProduto As Integer, _
                    ByRef DtLmc As Date, _
                    ByRef NoTanque As Byte) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef EstoqueLMCBO As EstoqueLMCBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef EstoqueLMCBO As EstoqueLMCBO)

    Sub _excluir(ByRef BDados As BancoDeDados, _
                 ByRef CdPessoaUsuaria As Integer,
                 ByRef CdProduto As Integer, _
                 ByRef DtLmc As Date,
                 ByRef NoTanque As Byte)

#End Region

#Region " Métodos de verificação de existência de um registro "

    ''' <summary>
    ''' Retorna true ou false indicando se o Registro existe ou não no Banco de Dados
    ''' </summary>
    ''' <param name="BDados">Conexão com o Banco que será consultado/alterado/excluido</param>
    ''' <param name="CdPessoaUsuaria">Id do Registro</param>
    ''' <param name="CdProduto">Id do Registro</param>
    ''' <param name="DtLmc">Id do Registro</param>
    ''' <returns>Boolean</returns>
    Function _existe(ByRef BDados As BancoDeDados, _
                     ByRef CdPessoaUsuaria As Integer, _
                     ByRef CdProduto As Integer, _
                     ByRef DtLmc As Date, _
                     ByRef NoTanque As Byte) As Boolean


#End Region

#Region " PAF "

    ''' <summary>
    ''' Takes the same four-part key as _obter and _existe and returns an Integer, not a reader.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                      ByRef CdPessoaUsuaria As Integer, _
                      ByRef CdProduto As Integer, _
                      ByRef DtLmc As Date, _
                      ByRef NoTanque As Byte) As Integer

    ''' <summary>
    ''' Receives the business object rather than the key, so the row it concerns is identified by
    ''' that object's values.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
                                        ByRef EstoqueLMCBO As EstoqueLMCBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    ''' <summary>
    ''' Needs only the connection, because it concerns the whole table rather than one row.
    ''' </summary>
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
                                           ByRef EstoqueLMCBO As EstoqueLMCBO) As Boolean

    ''' <summary>
    ''' Has no product or tank argument, so its scope is set by the user and the LMC date alone.
    ''' </summary>
    Sub _incluirEstoqueLmc(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtLmc As Date)

    ''' <summary>
    ''' Takes exactly the same arguments as _incluirEstoqueLmc, so both members address the same
    ''' user-and-date scope.
    ''' </summary>
    Sub _excluirEstoqueLmc(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtLmc As Date)

#End Region

End Interface
