''' <summary>
''' Declares data access for SerieNF records keyed by CdPessoaUsuaria plus a Byte CdSerie. It has
''' the standard query, read and write members plus PAF checksum routines at record and table level.
''' </summary>
Public Interface ISerieNFDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' CdSerie is a Byte, so series codes are limited to 0 to 255. Both filters default to 0.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdSerie As Byte = 0) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' Key pair order is CdPessoaUsuaria then CdSerie, repeated by _excluir, _existe and
    ''' _obterNoCheckSum.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSerie As Byte) As System.Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef SerieNFBO As SerieNFBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef SerieNFBO As SerieNFBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSerie As Byte)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSerie As Byte) As Boolean
    ''' <summary>
    ''' Returns the Integer checksum stored for the keyed series record.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSerie As Byte) As Integer

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef SerieNFBO As SerieNFBO)
    ''' <summary>
    ''' Table-wide update that takes only the connection.
    ''' </summary>
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    ''' <summary>
    ''' Validates one record using the business object, not the key pair.
    ''' </summary>
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
     ByRef SerieNFBO As SerieNFBO) As Boolean
End Interface
