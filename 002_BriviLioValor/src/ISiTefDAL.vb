''' <summary>
''' Declares data access for SiTef records identified by a three-part key: CdPessoaUsuaria, the
''' string DsTipoOperacao and NoIdentificacao. It has the standard query, read, write, existence and
''' checksum members, with no PAF routines.
''' </summary>
Public Interface ISiTefDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' All three key parts are optional filters here, defaulting to 0 or the empty string.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DsTipoOperacao As String = "", Optional ByVal NoIdentificacao As Integer = 0) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' The key mixes Integer and String parts, all passed ByRef, so string values must match
    ''' whatever the store holds.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsTipoOperacao As String, ByRef NoIdentificacao As Integer) As System.Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef SiTefBO As SiTefBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef SiTefBO As SiTefBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsTipoOperacao As String, ByRef NoIdentificacao As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsTipoOperacao As String, ByRef NoIdentificacao As Integer) As Boolean
    ''' <summary>
    ''' Returns the stored Integer checksum for the three-part key.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsTipoOperacao As String, ByRef NoIdentificacao As Integer) As Integer

End Interface
