' Declares data access for pipe-system stock rows, keyed by user, pipe-system code (a Byte) and
' stock date. On top of CRUD, existence and PAF checksum members, it adds a date-range query, a
' calculation that returns an Integer, a lookup for one pipe system on an LMC date, and an update
' of the daily-closing flag for one user. The daily-closing flag has a different type in different
' members: an Integer defaulting to -1 in _consultar, a Boolean in the calculation, and an Integer
' again in the flag update.
Imports System
Imports System.Data.Common

Public Interface IEstoqueSisTubulacaoDAL

#Region " IdentificadorIdentificador "

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

#End Region

#Region " Métodos do CRUD "

    ''' <summary>
    ''' FlCalcFecDiario defaults to -1 rather than 0, so an omitted flag stays distinguishable from
    ''' an explicit 0. The other filters default to 0 or to the Date type's default value.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional CdPessoaUsuaria As Integer = 0, _
                        Optional CdSisTubulacao As Byte = 0, _
                        Optional DtEstoque As Date = Nothing, _
                        Optional FlCalcFecDiario As Integer = -1) As DbDataReader

    ''' <summary>
    ''' Here the key has three parts; the daily-closing flag is a filter in _consultar but not part
    ''' of the identity.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, _
                    ByRef CdPessoaUsuaria As Integer, _
                    ByRef CdSisTubulacao As Byte, _
                    ByRef DtEstoque As Date) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef EstoqueSisTubulacaoBO As EstoqueSisTubulacaoBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef EstoqueSisTubulacaoBO As EstoqueSisTubulacaoBO)

    Sub _excluir(ByRef BDados As BancoDeDados, _
                 ByRef CdPessoaUsuaria As Integer, _
                 ByRef CdSisTubulacao As Byte, _
                 ByRef DtEstoque As Date)

#End Region

#Region " Métodos de verificação de existência de um registro "

    ''' <summary>
    ''' Retorna true ou false indicando se o Registro existe ou não no Banco de Dados
    ''' </summary>
    ''' <param name="BDados">Conexão com o Banco que será consultado/alterado/excluido</param>
    ''' <param name="CdPessoaUsuaria">Id do Registro</param>
    ''' <param name="CdSisTubulacao">Id do Registro</param>
    ''' <param name="DtEstoque">Id do Registro</param>
    ''' <returns>Boolean</returns>
    Function _existe(ByRef BDados As BancoDeDados, _
                     ByRef CdPessoaUsuaria As Integer, _
                     ByRef CdSisTubulacao As Byte, _
                     ByRef DtEstoque As Date) As Boolean


#End Region

#Region " PAF "

    ''' <summary>
    ''' Takes the same three-part key as _obter and returns an Integer.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                      ByRef CdPessoaUsuaria As Integer, _
                      ByRef CdSisTubulacao As Byte, _
                      ByRef DtEstoque As Date) As Integer

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
                                        ByRef EstoqueSisTubulacaoBO As EstoqueSisTubulacaoBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
                                           ByRef EstoqueSisTubulacaoBO As EstoqueSisTubulacaoBO) As Boolean

#End Region

    ''' <summary>
    ''' Selects by user and a date window instead of by key, so the reader it returns can hold many
    ''' rows.
    ''' </summary>
    Function _consultarEstoqueSisTubulacao(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicial As Date, DtFinal As Date) As DbDataReader

    ''' <summary>
    ''' Receives the flag as a Boolean and takes a start date together with a daily-closing date. It
    ''' returns a single Integer rather than a reader.
    ''' </summary>
    Function _calcularEstoqueSistemaTubulacao(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicial As Date, DtFechamentoDiario As Date, FlCalcFecDiario As Boolean) As Integer

    ''' <summary>
    ''' CdSisTubulacao is an Integer here, while the table key is a Byte, so a Byte code widens to
    ''' it without any loss.
    ''' </summary>
    Function _estoqueParaSistemaDeTubulacao(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdSisTubulacao As Integer, DtLmc As Date) As DbDataReader

    ''' <summary>
    ''' Takes the flag as an Integer, matching the filter type in _consultar rather than the Boolean
    ''' used by _calcularEstoqueSistemaTubulacao.
    ''' </summary>
    Sub _atualizarCalculoFechamentoDiarioNoEstoqueSisTubulacao(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, FlCalcFecDiario As Integer)

End Interface
