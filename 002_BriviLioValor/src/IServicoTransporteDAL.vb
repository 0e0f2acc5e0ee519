''' <summary>
''' Declares data access for ServicoTransporte records keyed by CdPessoaUsuaria plus
''' CdServicoTransporte. It has the standard query, read, write, existence and checksum members, and
''' no PAF routines.
''' </summary>
Public Interface IServicoTransporteDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' DsServicoTransporte can be used as a filter but is not part of the key; all filters default
    ''' to 0 or the empty string.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdServicoTransporte As Integer = 0, Optional ByVal DsServicoTransporte As String = "") As System.Data.Common.DbDataReader
    ''' <summary>
    ''' The key pair is passed ByRef, in the same order as _excluir and _existe.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdServicoTransporte As Integer) As System.Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ServicoTransporteBO As ServicoTransporteBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ServicoTransporteBO As ServicoTransporteBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdServicoTransporte As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdServicoTransporte As Integer) As Boolean
    ''' <summary>
    ''' Returns the stored Integer checksum for the keyed record.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdServicoTransporte As Integer) As Integer

End Interface
