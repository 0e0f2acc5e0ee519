''' <summary>
''' Declares data access for Sincronizacao records keyed by the single Integer IdSincronizacao.
''' Besides the standard members and PAF checksum routines, it can delete records by the DsEvento
''' and DsChave pair, so callers can remove records without knowing their identifiers.
''' </summary>
Public Interface ISincronizacaoDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' HrSincronizacaoInicial and HrSincronizacaoFinal are DateTime bounds that default to Nothing,
    ''' meaning DateTime.MinValue; the text filters default to the empty string.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional ByVal DsChave As String = "", _
                        Optional ByVal DsEvento As String = "", _
                        Optional ByVal HrSincronizacaoInicial As DateTime = Nothing, _
                        Optional ByVal HrSincronizacaoFinal As DateTime = Nothing, _
                        Optional ByVal IdSincronizacao As Integer = 0, _
                        Optional ByVal NmTabela As String = "") As System.Data.Common.DbDataReader
    ''' <summary>
    ''' Uses only IdSincronizacao; NmTabela, DsEvento and DsChave are not part of the key.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef IdSincronizacao As Integer) As System.Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef SincronizacaoBO As SincronizacaoBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef SincronizacaoBO As SincronizacaoBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef IdSincronizacao As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef IdSincronizacao As Integer) As Boolean
    ''' <summary>
    ''' Returns the stored Integer checksum for the given identifier.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdSincronizacao As Integer) As Integer

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef SincronizacaoBO As SincronizacaoBO)
    ''' <summary>
    ''' Works on the whole table and takes no record argument.
    ''' </summary>
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    ''' <summary>
    ''' Validates one record through its business object.
    ''' </summary>
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
     ByRef SincronizacaoBO As SincronizacaoBO) As Boolean

    ''' <summary>
    ''' Arguments are ByVal strings, unlike the ByRef key of _excluir. The event and key pair, not
    ''' IdSincronizacao, selects what is removed.
    ''' </summary>
    Sub _excluirSincronizacao(ByRef BDados As BancoDeDados, ByVal DsEvento As String, ByVal DsChave As String)

End Interface
