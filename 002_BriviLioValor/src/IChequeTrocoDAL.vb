''' <summary>
''' Declares data access for change cheques, mostly keyed by CdPessoaUsuaria and NoLanCcBancaria.
''' Further members cover cash-register supply queries, transfer between employees and lookup by
''' lot. _existe has three overloads: the two-key form, one keyed by bank, branch, account and
''' launch identifier, and one taking both sets of keys. Calls resolve by argument count and types,
''' so adding or dropping an argument can silently switch to another overload. The readers returned
''' here are forward-only and must be closed by the caller.
''' </summary>
Public Interface IChequeTrocoDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' IdLancamento is an Integer filter here but a String in the _existe overloads and in
    ''' _consultarChequeTroco. A value taken from one place must be converted before it is passed to
    ''' the other.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional CdPessoaUsuaria As Integer = Nothing,
                        Optional NoLanCcBancaria As Integer = Nothing,
                        Optional CdBanco As Integer = Nothing,
                        Optional CdAgencia As Integer = Nothing,
                        Optional CdConta As Integer = Nothing,
                        Optional IdLancamento As Integer = Nothing
                       ) As Common.DbDataReader

    Function _obter(ByRef BDados As BancoDeDados,
                   ByRef CdPessoaUsuaria As Integer,
                   ByRef NoLanCcBancaria As Integer) As Common.DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ChequeTrocoBO As ChequeTrocoBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ChequeTrocoBO As ChequeTrocoBO)

    Sub _excluir(ByRef BDados As BancoDeDados,
                ByRef CdPessoaUsuaria As Integer,
                ByRef NoLanCcBancaria As Integer)

    Function _existe(ByRef BDados As BancoDeDados,
                    ByRef CdPessoaUsuaria As Integer,
                    ByRef NoLanCcBancaria As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                             ByRef CdPessoaUsuaria As Integer,
                             ByRef NoLanCcBancaria As Integer) As Integer

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ChequeTrocoBO As ChequeTrocoBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ChequeTrocoBO As ChequeTrocoBO) As Boolean

    ''' <summary>
    ''' Takes the same CdPessoaUsuaria and CdCaixa pair as _chequesTrocoEmSuprimento, and both
    ''' return a reader, so a caller needing both result sets makes two calls.
    ''' </summary>
    Function _funcionarioComChequeTrocoEmSuprimento(ByRef BDados As BancoDeDados,
                                                    ByVal CdPessoaUsuaria As Integer,
                                                    ByVal CdCaixa As Integer) As Common.DbDataReader


    Function _chequesTrocoEmSuprimento(ByRef BDados As BancoDeDados,
                                       ByVal CdPessoaUsuaria As Integer,
                                       ByVal CdCaixa As Integer) As Common.DbDataReader

    ''' <summary>
    ''' Besides the connection, eight Integer arguments and one Decimal sit in a row, with the old
    ''' and new employee codes next to each other. Named arguments keep CdFuncionarioAntigo and
    ''' CdFuncionarioNovo, or NoChequeInicial and NoChequeFinal, from being swapped unnoticed.
    ''' </summary>
    Sub _transferirChequeTroco(ByRef BDados As BancoDeDados,
                                ByVal CdPessoaUsuaria As Integer,
                                ByVal CdBanco As Integer,
                                ByVal NoChequeInicial As Integer,
                                ByVal NoChequeFinal As Integer,
                                ByVal QtCheque As Integer,
                                ByVal VlCheque As Decimal,
                                ByVal CdFuncionarioAntigo As Integer,
                                ByVal CdFuncionarioNovo As Integer,
                                ByVal CdCaixaNovo As Integer)



    ''' <summary>
    ''' This overload keys on CdPessoaUsuaria, CdBanco, CdAgencia, CdConta and the String
    ''' IdLancamento. Its key parameters are ByVal, so unlike the two-key _existe it cannot write
    ''' back to the caller's variables.
    ''' </summary>
    Function _existe(ByRef BDados As BancoDeDados,
                    ByVal CdPessoaUsuaria As Integer,
                    ByVal CdBanco As Integer,
                    ByVal CdAgencia As Integer,
                    ByVal CdConta As Integer,
                    ByVal IdLancamento As String) As Boolean

    ''' <summary>
    ''' Returns a single Integer from the same two-part key that _obter uses, rather than a reader.
    ''' </summary>
    Function _consultarCaixaDoChequeTroco(ByRef BDados As BancoDeDados,
                                          ByVal CdPessoaUsuaria As Integer,
                                          ByVal NoLanCcBancaria As Integer) As Integer

    ''' <summary>
    ''' Shares the CdPessoaUsuaria and NoLanCcBancaria key with _excluir but passes it ByVal, and is
    ''' declared as a member separate from _excluir.
    ''' </summary>
    Sub _excluirChequeTrocoLancamentoBancarioERecebimento(ByRef BDados As BancoDeDados,
                                                   ByVal CdPessoaUsuaria As Integer,
                                                   ByVal NoLanCcBancaria As Integer
                                                 )
    ''' <summary>
    ''' The only member in this interface that takes BDados ByVal. The implementation gets a copy of
    ''' the caller's reference and cannot replace it, though it still reaches the same connection
    ''' object.
    ''' </summary>
    Function _existe(ByVal BDados As BancoDeDados,
                     ByVal CdPessoaUsuaria As Integer,
                     ByVal NoLanCcBancaria As Integer,
                     ByVal CdBanco As Integer,
                     ByVal CdAgencia As Integer,
                     ByVal CdConta As Integer,
                     ByVal IdLancamento As String
                     ) As Boolean

    Function _consultarLancamentoChequeTroco(ByRef BDados As BancoDeDados,
                                             ByVal CdPessoaUsuaria As Integer,
                                             ByVal NoLanCcBancaria As Integer) As Common.DbDataReader

    Function _consultarChequeTroco(ByRef BDados As BancoDeDados,
                                   ByVal CdPessoaUsuaria As Integer,
                                   ByVal IdLancamento As String) As Common.DbDataReader

    ''' <summary>
    ''' The only member keyed by a lot number, NoLoteChequeTroco, and it returns the matching rows
    ''' as a reader.
    ''' </summary>
    Function _consultarLoteChequeTroco(ByRef BDados As BancoDeDados,
                                        ByVal CdPessoaUsuaria As Integer,
                                        ByVal NoLoteChequeTroco As Integer) As Common.DbDataReader
End Interface
