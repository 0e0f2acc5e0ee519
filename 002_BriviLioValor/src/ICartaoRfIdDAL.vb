''' <summary>
''' Declares the data-access contract for RFID card records. Every member takes the BancoDeDados
''' object as its first argument, passed ByRef, so an implementation may replace the caller's
''' reference. A single card is addressed by the pair CdPessoaUsuaria plus DsIdentificadorCartao in
''' _obter, _excluir, _existe and _obterNoCheckSum. _incluir, _alterar and the record-level checksum
''' members take a whole CartaoRfIdBO instead. Multi-row queries hand back an open
''' Common.DbDataReader, which is forward-only and must be closed by the caller.
''' </summary>
Public Interface ICartaoRfIdDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Each Optional filter defaults to 0 or "", so an implementation cannot tell an omitted filter
    ''' from a caller who passes 0 or "" on purpose.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional CdFuncionario As Integer = 0,
                        Optional CdPessoaUsuaria As Integer = 0,
                        Optional CdPessoa As Integer = 0,
                        Optional DsEtiqueta As String = "",
                        Optional DsIdentificadorCartao As String = "",
                        Optional NmPessoa As String = "",
                        Optional NmFuncionario As String = "",
                        Optional NoTipoIdentificacao As Integer = 0) As Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados,
                   ByRef CdPessoaUsuaria As Integer,
                   ByRef DsIdentificadorCartao As String) As Common.DbDataReader
    ''' <summary>
    ''' Unlike _obter, both key values are ByVal here, so the implementation cannot write back into
    ''' the caller's variables.
    ''' </summary>
    Function _obterClienteFidelidade(ByRef BDados As BancoDeDados,
                                    CdPessoaUsuaria As Integer,
                                    DsIdentificadorCartao As String) As Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef CartaoRfIdBO As CartaoRfIdBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef CartaoRfIdBO As CartaoRfIdBO)
    Sub _excluir(ByRef BDados As BancoDeDados,
                ByRef CdPessoaUsuaria As Integer,
                ByRef DsIdentificadorCartao As String)
    Function _existe(ByRef BDados As BancoDeDados,
                    ByRef CdPessoaUsuaria As Integer,
                    ByRef DsIdentificadorCartao As String) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                             ByRef CdPessoaUsuaria As Integer,
                             ByRef DsIdentificadorCartao As String) As Integer
    ''' <summary>
    ''' Returns a single Integer rather than a reader, and is keyed by CdPessoaUsuaria and
    ''' CdFuncionario instead of the card identifier.
    ''' </summary>
    Function _consultarQtCaixaAberto(ByRef BDados As BancoDeDados,
                                    ByRef CdPessoaUsuaria As Integer,
                                    ByRef CdFuncionario As Integer) As Integer

    Function _obterCartoesComCaixaAberto(ByRef BDados As BancoDeDados,
                                        ByRef CdPessoaUsuaria As Integer) As Common.DbDataReader

    ''' <summary>
    ''' The four PAF checksum members form a record-level pair and a table-level pair. The
    ''' record-level ones take the same CartaoRfIdBO type that _incluir and _alterar take, while the
    ''' table-level ones need only the connection.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CartaoRfIdBO As CartaoRfIdBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CartaoRfIdBO As CartaoRfIdBO) As Boolean

    ''' <summary>
    ''' Both codes are ByVal Integers in the same order as in _consultarQtCaixaAberto, where they
    ''' are ByRef.
    ''' </summary>
    Function _existeCartaoRfIdParaOFuncionario(ByRef BDados As BancoDeDados,
                                           ByVal CdPessoaUsuaria As Integer,
                                           ByVal CdFuncionario As Integer) As Boolean

    Function _ObterQuantidadeIdtenficacaoRFIDQueEstaoVinculadas(ByRef BDados As BancoDeDados) As Integer

    Function _consultarCartoesQueSeraoIncluidosNaListaNegra(
                                                           ByRef BDados As BancoDeDados,
                                                           ByVal CdPessoaUsuaria As Integer
                                                           ) As Common.DbDataReader


    Function _consultarCartoesQueEstaoComCaixaAberto(ByRef BDados As BancoDeDados,
                                                           ByVal CdPessoaUsuaria As Integer
                                                           ) As Common.DbDataReader

    ''' <summary>
    ''' Takes CdAutomacaoBomba alongside CdPessoaUsuaria, both ByVal, and as a Sub gives no count or
    ''' status back to the caller.
    ''' </summary>
    Sub _atualizarTodosIdentificacaoRFIDParaSerCadastradoNaAutomacao(
                                                                    ByRef BDados As BancoDeDados,
                                                                    ByVal CdPessoaUsuaria As Integer,
                                                                    ByVal CdAutomacaoBomba As Integer)

End Interface
