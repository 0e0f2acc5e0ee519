''' <summary>
''' Declares the data-access contract for NCM subitem records, keyed by five NCM code levels. A
''' filtered query and a keyed read return open DbDataReaders. Insert and update take a
''' NCMSubItemBO, and delete, existence and checksum-number lookups take the key. Record and table
''' checksums are updated and validated through separate methods.
''' </summary>
Public Interface INCMSubItemDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' The numeric levels default to -1 and the two text filters, DsNCM and NmNCMSubItem, default
    ''' to the empty string. A real value equal to a default cannot be told apart from an omitted
    ''' filter.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional CdNCMCapitulo As Integer = -1, _
                        Optional CdNCMItem As Integer = -1, _
                        Optional CdNCMPosicao As Integer = -1, _
                        Optional CdNCMSubItem As Integer = -1, _
                        Optional CdNCMSubPosicao As Integer = -1, _
                        Optional DsNCM As String = "", _
                        Optional NmNCMSubItem As String = "") As Data.Common.DbDataReader
    ''' <summary>
    ''' Key order is chapter, item, position, subitem, subposition, which is not the hierarchy
    ''' order. All five are Integer, so swapped positional arguments compile without error.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdNCMCapitulo As Integer, ByRef CdNCMItem As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubItem As Integer, ByRef CdNCMSubPosicao As Integer) As Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef NCMSubItemBO As NCMSubItemBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef NCMSubItemBO As NCMSubItemBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdNCMCapitulo As Integer, ByRef CdNCMItem As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubItem As Integer, ByRef CdNCMSubPosicao As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdNCMCapitulo As Integer, ByRef CdNCMItem As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubItem As Integer, ByRef CdNCMSubPosicao As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdNCMCapitulo As Integer, ByRef CdNCMItem As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubItem As Integer, ByRef CdNCMSubPosicao As Integer) As Integer
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NCMSubItemBO As NCMSubItemBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NCMSubItemBO As NCMSubItemBO) As Boolean
End Interface
