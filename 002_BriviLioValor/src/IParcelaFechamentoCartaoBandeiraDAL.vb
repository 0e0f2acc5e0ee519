''' <summary>
''' Declares database access for card-closing parcel rows keyed by four Integers: CdBandeiraCartao,
''' CdFechamentoCartao, CdPessoaUsuaria and NoParcela. The usual fetch, delete, existence and
''' checksum members each take all four in that order. Three further members work on a broader set:
''' a listing by user and closing, a listing that also fixes the brand, and a delete by user and
''' closing. These three take their arguments ByVal, while the keyed members take theirs ByRef.
''' </summary>
Public Interface IParcelaFechamentoCartaoBandeiraDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' The credit date is filtered as a range between DtCreditoBancoInicial and
    ''' DtCreditoBancoFinal, both defaulting to Nothing, which is Date.MinValue. CdSeqDespesa,
    ''' NoItemDespesa and NoLanCcBancaria are further filters that are not part of the key.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                               Optional ByVal CdBandeiraCartao As Integer = 0, _
                               Optional ByVal CdFechamentoCartao As Integer = 0, _
                               Optional ByVal CdPessoaUsuaria As Integer = 0, _
                               Optional ByVal CdSeqDespesa As Integer = 0, _
                               Optional ByVal DtCreditoBancoInicial As Date = Nothing, _
                               Optional ByVal DtCreditoBancoFinal As Date = Nothing, _
                               Optional ByVal NoItemDespesa As Integer = 0, _
                               Optional ByVal NoLanCcBancaria As Integer = 0, _
                               Optional ByVal NoParcela As Integer = 0) As System.Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, _
                           ByRef CdBandeiraCartao As Integer, _
                           ByRef CdFechamentoCartao As Integer, _
                           ByRef CdPessoaUsuaria As Integer, _
                           ByRef NoParcela As Integer) As System.Data.Common.DbDataReader


    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ParcelaFechamentoCartaoBandeiraBO As ParcelaFechamentoCartaoBandeiraBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ParcelaFechamentoCartaoBandeiraBO As ParcelaFechamentoCartaoBandeiraBO)
    Sub _excluir(ByRef BDados As BancoDeDados, _
                      ByRef CdBandeiraCartao As Integer, _
                      ByRef CdFechamentoCartao As Integer, _
                      ByRef CdPessoaUsuaria As Integer, _
                      ByRef NoParcela As Integer)
    ''' <summary>
    ''' Verifica se o registro existe na tabela
    ''' </summary>       
    Function _existe(ByRef BDados As BancoDeDados, _
                         ByRef CdBandeiraCartao As Integer, _
                         ByRef CdFechamentoCartao As Integer, _
                         ByRef CdPessoaUsuaria As Integer, _
                         ByRef NoParcela As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                             ByRef CdBandeiraCartao As Integer, _
                             ByRef CdFechamentoCartao As Integer, _
                             ByRef CdPessoaUsuaria As Integer, _
                             ByRef NoParcela As Integer) As Integer


    ''' <summary>
    ''' This takes only CdPessoaUsuaria and CdFechamentoCartao. Brand and parcel are left open, so
    ''' one call can cover every parcel of every brand in that closing.
    ''' </summary>
    Function _consultarParcelaFechamentoCartaoBandeira(ByRef BDados As BancoDeDados, _
                      ByVal CdPessoaUsuaria As Integer, ByVal CdFechamentoCartao As Integer) As System.Data.Common.DbDataReader

    ''' <summary>
    ''' This adds CdBandeiraCartao to the pair used by _consultarParcelaFechamentoCartaoBandeira,
    ''' but still leaves NoParcela open.
    ''' </summary>
    Function _consultarParcelaFechamentoCartaoBandeiraParaExclusao(ByRef BDados As BancoDeDados, _
                      ByVal CdPessoaUsuaria As Integer, ByVal CdFechamentoCartao As Integer, _
                      ByVal CdBandeiraCartao As Integer) As System.Data.Common.DbDataReader

    ''' <summary>
    ''' Deletion here is driven by user and closing alone. _excluir, by contrast, needs all four key
    ''' parts.
    ''' </summary>
    Sub _excluirParcelaFechamentoCartaoBandeira(ByRef BDados As BancoDeDados, _
                                      ByVal CdPessoaUsuaria As Integer, ByVal CdFechamentoCartao As Integer)

End Interface
