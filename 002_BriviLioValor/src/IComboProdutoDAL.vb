''' <summary>
''' Declares data access for product combos keyed by CdComboProduto and CdPessoaUsuaria, with the
''' standard single-row members, a filtered query and the PAF checksum group on ComboProdutoBO. The
''' keyed members list the combo code before the user entity code, the reverse of
''' IComandaEletronicaDAL. Both are Integers, so a swap compiles.
''' </summary>
Public Interface IComboProdutoDAL


  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

  ''' <summary>
  ''' IcAtivo defaults to -1 instead of 0, keeping 0 available as a real filter value. The code
  ''' filters default to 0 and NmComboProduto defaults to "".
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados,
                      Optional CdComboProduto As Integer = Nothing,
                      Optional CdPessoaUsuaria As Integer = Nothing,
                      Optional NmComboProduto As String = "",
                      Optional IcAtivo As Integer = -1) As Common.DbDataReader

  Function _obter(ByRef BDados As BancoDeDados,
                  ByRef CdComboProduto As Integer,
                  ByRef CdPessoaUsuaria As Integer) As Common.DbDataReader

  Sub _incluir(ByRef BDados As BancoDeDados, ByRef ComboProdutoBO As ComboProdutoBO)

  Sub _alterar(ByRef BDados As BancoDeDados, ByRef ComboProdutoBO As ComboProdutoBO)

  Sub _excluir(ByRef BDados As BancoDeDados,
               ByRef CdComboProduto As Integer,
               ByRef CdPessoaUsuaria As Integer)

  Function _existe(ByRef BDados As BancoDeDados,
                   ByRef CdComboProduto As Integer,
                   ByRef CdPessoaUsuaria As Integer) As Boolean

  Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                            ByRef CdComboProduto As Integer,
                            ByRef CdPessoaUsuaria As Integer) As Integer

  Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ComboProdutoBO As ComboProdutoBO)
  Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
  Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
  Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ComboProdutoBO As ComboProdutoBO) As Boolean
End Interface
