''' <summary>
''' Declares data access for ServicoCTe records identified by a five-part key: CdPessoaEmitente,
''' CdPessoaUsuaria, CdServicoTransporte, CdTipoCTe and NoCTe. Unlike several sibling interfaces, it
''' has no PAF checksum routines.
''' </summary>
Public Interface IServicoCTeDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' VlServico is a filter here but not part of the key, so several rows with the same key values
    ''' are told apart only by the key, not by amount.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional ByVal CdPessoaEmitente As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdServicoTransporte As Integer = 0, Optional ByVal CdTipoCTe As Integer = 0, Optional ByVal NoCTe As Integer = 0, Optional ByVal VlServico As System.Decimal = 0) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' All five key values are passed ByRef, in the same order used by _excluir, _existe and
    ''' _obterNoCheckSum.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaEmitente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdServicoTransporte As Integer, ByRef CdTipoCTe As Integer, ByRef NoCTe As Integer) As System.Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ServicoCTeBO As ServicoCTeBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ServicoCTeBO As ServicoCTeBO)
    ''' <summary>
    ''' Every one of the five key parts must be given; none is optional.
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaEmitente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdServicoTransporte As Integer, ByRef CdTipoCTe As Integer, ByRef NoCTe As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaEmitente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdServicoTransporte As Integer, ByRef CdTipoCTe As Integer, ByRef NoCTe As Integer) As Boolean
    ''' <summary>
    ''' Returns the stored Integer checksum for the five-part key.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaEmitente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdServicoTransporte As Integer, ByRef CdTipoCTe As Integer, ByRef NoCTe As Integer) As Integer

End Interface
