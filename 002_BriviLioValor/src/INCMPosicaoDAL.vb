''' <summary>
''' Declares the data-access contract for NCM position records, which are keyed by chapter and
''' position code. It covers getting an identifier, a filtered query and a single-row read that both
''' return open readers, insert, update, delete and an existence test. It also keeps checksums for
''' single records and for the whole table.
''' </summary>
Public Interface INCMPosicaoDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Both filters default to -1, so a real code of -1 cannot be told apart from a filter that was
    ''' left out.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional CdNCMCapitulo As Integer = -1, _
                        Optional CdNCMPosicao As Integer = -1) As Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdNCMCapitulo As Integer, ByRef CdNCMPosicao As Integer) As Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef NCMPosicaoBO As NCMPosicaoBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef NCMPosicaoBO As NCMPosicaoBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdNCMCapitulo As Integer, ByRef CdNCMPosicao As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdNCMCapitulo As Integer, ByRef CdNCMPosicao As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdNCMCapitulo As Integer, ByRef CdNCMPosicao As Integer) As Integer
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NCMPosicaoBO As NCMPosicaoBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NCMPosicaoBO As NCMPosicaoBO) As Boolean
End Interface
