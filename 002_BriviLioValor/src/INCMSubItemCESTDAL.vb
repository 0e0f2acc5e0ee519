''' <summary>
''' Declares the data-access contract for records that link an NCM subitem to a CEST code. Queries
''' and single-row reads return open DbDataReaders, which the caller must close. Writes take a
''' filled NCMSubItemCESTBO, while delete, existence and checksum-number lookups take the full
''' six-part key. Checksums are kept both per record and for the whole table.
''' </summary>
Public Interface INCMSubItemCESTDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' CdCEST defaults to the empty string and each NCM level defaults to -1, so these values are
    ''' the only sign that a filter was omitted.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional CdCEST As String = "", _
                        Optional CdNCMCapitulo As Integer = -1, _
                        Optional CdNCMItem As Integer = -1, _
                        Optional CdNCMPosicao As Integer = -1, _
                        Optional CdNCMSubItem As Integer = -1, _
                        Optional CdNCMSubPosicao As Integer = -1) As Data.Common.DbDataReader
    ''' <summary>
    ''' The key is the CEST code followed by chapter, item, position, subitem and subposition. This
    ''' is the same order as the filters above, not the NCM hierarchy order. Because the five levels
    ''' are all Integer, swapped arguments still compile.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdCEST As String, ByRef CdNCMCapitulo As Integer, ByRef CdNCMItem As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubItem As Integer, ByRef CdNCMSubPosicao As Integer) As Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef NCMSubItemCESTBO As NCMSubItemCESTBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef NCMSubItemCESTBO As NCMSubItemCESTBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCEST As String, ByRef CdNCMCapitulo As Integer, ByRef CdNCMItem As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubItem As Integer, ByRef CdNCMSubPosicao As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdCEST As String, ByRef CdNCMCapitulo As Integer, ByRef CdNCMItem As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubItem As Integer, ByRef CdNCMSubPosicao As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCEST As String, ByRef CdNCMCapitulo As Integer, ByRef CdNCMItem As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubItem As Integer, ByRef CdNCMSubPosicao As Integer) As Integer
    ''' <summary>
    ''' Checksum methods at record level work from a BO, and the table-level pair needs only the
    ''' database.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NCMSubItemCESTBO As NCMSubItemCESTBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NCMSubItemCESTBO As NCMSubItemCESTBO) As Boolean
End Interface
