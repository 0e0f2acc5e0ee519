''' <summary>
''' Declares the data-access contract for NCM subpositions, keyed by chapter, position and
''' subposition. It offers a filtered query, a keyed read, insert, update, delete, an existence test
''' and checksum upkeep. Readers come back open for the caller to close.
''' </summary>
Public Interface INCMSubPosicaoDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Each filter defaults to -1, which marks it as not supplied, so -1 cannot be searched for as
    ''' a real code.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional CdNCMCapitulo As Integer = -1, _
                        Optional CdNCMPosicao As Integer = -1, _
                        Optional CdNCMSubPosicao As Integer = -1) As Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdNCMCapitulo As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubPosicao As Integer) As Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef NCMSubPosicaoBO As NCMSubPosicaoBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef NCMSubPosicaoBO As NCMSubPosicaoBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdNCMCapitulo As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubPosicao As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdNCMCapitulo As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubPosicao As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdNCMCapitulo As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubPosicao As Integer) As Integer
    ''' <summary>
    ''' Record-level checksum methods need a filled NCMSubPosicaoBO, and table-level ones need only
    ''' the database.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NCMSubPosicaoBO As NCMSubPosicaoBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NCMSubPosicaoBO As NCMSubPosicaoBO) As Boolean
End Interface
