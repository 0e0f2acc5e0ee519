''' <summary>
''' Declares data access for output register codes keyed by four parts: the CdCfop string,
''' CdPessoaUsuaria, and two Byte type codes, TpProduto and TpRecebimento. The keyed members take
''' these parts in that order. _incluir and _alterar take a CodRegSaidaBO, and the PAF checksum
''' group works on the same BO type.
''' </summary>
Public Interface ICodRegSaidaDAL


  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

  ''' <summary>
  ''' TpProduto and TpRecebimento default to 0 through "= Nothing". Being Bytes, they hold only 0 to
  ''' 255, and converting a larger value with CByte throws an OverflowException.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados,
                      Optional CdCfop As String = "",
                      Optional CdPessoaUsuaria As Integer = Nothing,
                      Optional TpProduto As Byte = Nothing,
                      Optional TpRecebimento As Byte = Nothing) As Common.DbDataReader

  ''' <summary>
  ''' CdCfop is a String while the other three key parts are numeric, so the key mixes types and a
  ''' misplaced CdCfop fails to compile where a misplaced Byte may not.
  ''' </summary>
  Function _obter(ByRef BDados As BancoDeDados,
                  ByRef CdCfop As String,
                  ByRef CdPessoaUsuaria As Integer,
                  ByRef TpProduto As Byte,
                  ByRef TpRecebimento As Byte) As Common.DbDataReader

  Sub _incluir(ByRef BDados As BancoDeDados, ByRef CodRegSaidaBO As CodRegSaidaBO)

  Sub _alterar(ByRef BDados As BancoDeDados, ByRef CodRegSaidaBO As CodRegSaidaBO)

  Sub _excluir(ByRef BDados As BancoDeDados,
               ByRef CdCfop As String,
               ByRef CdPessoaUsuaria As Integer,
               ByRef TpProduto As Byte,
               ByRef TpRecebimento As Byte)

  Function _existe(ByRef BDados As BancoDeDados,
                   ByRef CdCfop As String,
                   ByRef CdPessoaUsuaria As Integer,
                   ByRef TpProduto As Byte,
                   ByRef TpRecebimento As Byte) As Boolean

  Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                            ByRef CdCfop As String,
                            ByRef CdPessoaUsuaria As Integer,
                            ByRef TpProduto As Byte,
                            ByRef TpRecebimento As Byte) As Integer

  ''' <summary>
  ''' The record-level checksum members take the whole CodRegSaidaBO rather than the four-part key.
  ''' </summary>
  Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CodRegSaidaBO As CodRegSaidaBO)
  Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
  Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
  Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CodRegSaidaBO As CodRegSaidaBO) As Boolean
End Interface
