' Declares data access for TEF extract rows keyed by an extract code and a user, covering CRUD, an
' existence check and a checksum-number lookup. The identifier query and the last-code query both
' return a Long, although the key parameters are Integer. One further member takes a user and a
' start date to adjust TEF transactions based on the extract data.
Imports System
Imports System.Data.Common

Public Interface IExtratoTEFDAL

#Region " IdentificadorIdentificador "

    ''' <summary>
    ''' Returns a Long while CdExtratoTef is an Integer, so storing the result as a key needs a
    ''' narrowing conversion. CInt throws OverflowException when the value is above
    ''' Integer.MaxValue.
    ''' </summary>
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Long

#End Region

#Region " Métodos do CRUD "

    ''' <summary>
    ''' Both filters default to 0, so an omitted filter reaches the implementation as code 0.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional CdExtratoTef As Integer = 0,
                        Optional CdPessoaUsuaria As Integer = 0) As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef CdExtratoTef As Integer,
                    ByRef CdPessoaUsuaria As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ExtratoTEFBO As ExtratoTEFBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ExtratoTEFBO As ExtratoTEFBO)

    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef CdExtratoTef As Integer,
                 ByRef CdPessoaUsuaria As Integer)

#End Region

#Region " Métodos de verificação de existência de um registro "

    ''' <summary>
    ''' Retorna true ou false indicando se o Registro existe ou não no Banco de Dados
    ''' </summary>
    ''' <param name="BDados">Conexão com o Banco que será consultado/alterado/excluido</param>
    ''' <param name="CdExtratoTef">Id do Registro</param>
    ''' <param name="CdPessoaUsuaria">Id do Registro</param>
    ''' <returns>Boolean</returns>
    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef CdExtratoTef As Integer,
                     ByRef CdPessoaUsuaria As Integer) As Boolean

#End Region

#Region " PAF "

    ''' <summary>
    ''' Takes the same two-part key as _obter and _existe.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef CdExtratoTef As Integer,
                              ByRef CdPessoaUsuaria As Integer) As Integer

#End Region

    ''' <summary>
    ''' Also returns a Long, so the same narrowing rule applies before the result is used as a
    ''' CdExtratoTef.
    ''' </summary>
    Function _obterUltimoCdExtratoTef(ByRef BDados As BancoDeDados) As Long

    ''' <summary>
    ''' Takes only a start date with no end date, and passes the user and date by value.
    ''' </summary>
    Sub _ajustarTransacaoTEFAPartirDoExtratoTEF(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicial As Date)

End Interface
