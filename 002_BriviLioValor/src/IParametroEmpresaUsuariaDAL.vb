''' <summary>
''' Declares database access for company parameter rows whose key is the single Integer
''' CdParametroEmpresaUsuaria. It offers a filtered lookup and a keyed fetch as DbDataReader, insert
''' and update from a ParametroEmpresaUsuariaBO, delete, an existence test and an Integer checksum.
''' It also has a lookup that resolves a value from a user, a parameter type and a reference date. A
''' DbDataReader is forward-only and stays open until the caller closes it.
''' </summary>
Public Interface IParametroEmpresaUsuariaDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Every filter is optional, and Nothing for the two Date filters means Date.MinValue in VB.
    ''' IcAtivo defaults to -1 rather than 0, so an omitted IcAtivo can be told apart from an
    ''' explicit 0.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                               Optional ByVal CdParametroEmpresaUsuaria As Integer = 0, _
                               Optional ByVal CdPessoaUsuaria As Integer = 0, _
                               Optional ByVal CdTipoParametroEmpresaUsuaria As Integer = 0, _
                               Optional ByVal DsValorParametroEmpresaUsuaria As String = "", _
                               Optional ByVal DtFinalVigencia As Date = Nothing, _
                               Optional ByVal DtInicioVigencia As Date = Nothing, _
                               Optional ByVal DsParametroEmpresaUsuaria As String = "", _
                               Optional ByVal IcAtivo As Integer = -1) As System.Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, _
                           ByRef CdParametroEmpresaUsuaria As Integer) As System.Data.Common.DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ParametroEmpresaUsuariaBO As ParametroEmpresaUsuariaBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ParametroEmpresaUsuariaBO As ParametroEmpresaUsuariaBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdParametroEmpresaUsuaria As Integer)
    ''' <summary>
    ''' Verifica se o registro existe na tabela
    ''' </summary>       
    Function _existe(ByRef BDados As BancoDeDados, _
                         ByRef CdParametroEmpresaUsuaria As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                             ByRef CdParametroEmpresaUsuaria As Integer) As Integer
    ''' <summary>
    ''' Unlike the other members, this one takes CdPessoaUsuaria as a String. It passes every
    ''' argument ByVal, so nothing is written back, and it returns a String instead of a reader.
    ''' </summary>
    Function _obterValorEmParametroEmpresaUsuaria(ByRef BDados As BancoDeDados, _
                                        ByVal CdPessoaUsuaria As String, _
                                        ByVal CdTipoParametroEmpresaUsuaria As Integer, _
                                        ByVal DtReferencia As Date) As String

End Interface
