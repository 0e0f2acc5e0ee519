''' <summary>
''' Declares data access for AjusteEDI records, whose key is the triple CdPessoaUsuaria, IdAjusteEDI
''' and IdResumoEletronicoCartaoEDI, each member receiving BancoDeDados by reference. _consultar
''' accepts thirteen optional filters, including three Inicial/Final date pairs. Omitted values take
''' their type's Nothing: 0 for the Int32 and Decimal filters and the zero Date (1 January 0001) for
''' the dates. A caller therefore cannot pass 0 or that date as a criterion distinct from leaving
''' the filter out. _obter, _excluir, _existe and _obterNoCheckSum require all three key parts, and
''' no PAF checksum members are declared.
''' </summary>
Public Interface IAjusteEDIDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32
    Function _consultar(
            ByRef BDados As BancoDeDados,
            Optional CdPessoaUsuaria As Int32 = Nothing,
            Optional DsNumeroCartao As String = "",
            Optional DtPagamentoOriginalInicial As Date = Nothing,
            Optional DtPagamentoOriginalFinal As Date = Nothing,
            Optional DtSolicitacaoCancelamentoInicial As Date = Nothing,
            Optional DtSolicitacaoCancelamentoFinal As Date = Nothing,
            Optional DtTransacaoOriginalInicial As Date = Nothing,
            Optional DtTransacaoOriginalFinal As Date = Nothing,
            Optional IdAjusteEDI As Int32 = Nothing,
            Optional IdResumoEletronicoCartaoEDI As Int32 = Nothing,
            Optional NoResumoDeVendaOriginal As Int32 = Nothing,
            Optional NoTipoAjusteEDI As Int32 = Nothing,
            Optional VlAjusteEDI As Decimal = Nothing
                        ) As Common.DbDataReader
    Function _obter(
            ByRef BDados As BancoDeDados,
            ByRef CdPessoaUsuaria As Int32,
            ByRef IdAjusteEDI As Int32,
            ByRef IdResumoEletronicoCartaoEDI As Int32
                    ) As Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef AjusteEDIBO As AjusteEDIBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef AjusteEDIBO As AjusteEDIBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef IdAjusteEDI As Int32, ByRef IdResumoEletronicoCartaoEDI As Int32)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef IdAjusteEDI As Int32, ByRef IdResumoEletronicoCartaoEDI As Int32) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef IdAjusteEDI As Int32, ByRef IdResumoEletronicoCartaoEDI As Int32) As Int32
End Interface
