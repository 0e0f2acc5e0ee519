''' <summary>
''' Declares the data-access contract for Bico records. Every member receives a BancoDeDados handle
''' as its first argument, so all database work goes through a handle the caller supplies.
''' Row-returning queries hand back a forward-only DbDataReader for the caller to read and dispose.
''' Scalar lookups return a code, price, date, reading or status directly. Besides plain CRUD, the
''' contract covers sending prices, updating status by logical address or by pump and hose, checking
''' encerrante sequences, tracking cashier responsibility, and keeping PAF checksums at both record
''' and table level. Many members take their keys ByRef, so an implementation may overwrite the
''' caller's variables.
''' </summary>
Public Interface IBicoDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Omitted numeric filters default to Nothing, which for Byte and Int32 is 0, so an explicit 0
    ''' cannot be told apart from a filter left out. IcBicoAtivo defaults to -1 instead, which keeps
    ''' both 0 and 1 available as real values a caller can ask for. NmProduto defaults to the empty
    ''' string.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdBico As Byte = Nothing, Optional ByVal CdPessoaUsuaria As Int32 = Nothing, Optional ByVal CdBomba As Int32 = Nothing, Optional ByVal NmProduto As String = "", Optional ByVal NoTipoControleResponsabilidade As Integer = Nothing, Optional ByVal IcBicoAtivo As Integer = -1) As Common.DbDataReader
    ''' <summary>
    ''' CdBico is a Brivilio these key-based members, so it must lie between 0 and 255; most other
    ''' members take it as Int32. The key order here is nozzle, then user.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdBico As Byte, ByRef CdPessoaUsuaria As Int32) As Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef BicoBO As BicoBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef BicoBO As BicoBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdBico As Byte, ByRef CdPessoaUsuaria As Int32)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdBico As Byte, ByRef CdPessoaUsuaria As Int32) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdBico As Byte, ByRef CdPessoaUsuaria As Int32) As Int32
    ''' <summary>
    ''' From this member on, the user code comes before the Bico code and CdBico is an Int32. This
    ''' is the reverse of the order used by _obter, _excluir and _existe, so positional calls must
    ''' be written with that swap in mind.
    ''' </summary>
    Function _obterNivelDePreco(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdBico As Int32) As Int32
    ''' <summary>
    ''' Unlike its neighbours, this takes both keys ByVal, so literals or expressions can be passed
    ''' with no write-back to the caller. The status comes back as a String.
    ''' </summary>
    Function _consultarStatusDoBicoNoBanco(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal CdBico As Int32) As String
    Function _obterPreco(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdBico As Int32) As Decimal
    ''' <summary>
    ''' Resolves a Bico code from its logical address string. _obterEnderecoLogicoPorBombaEMangueira
    ''' below goes from pump and hose numbers to that address, so the two calls chain from pump and
    ''' hose to address to code.
    ''' </summary>
    Function _obterBicoPorEnderecoLogico(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByVal DeEnderecoLogico As String) As Int32
    Function _obterBicoPorBombaEMangueira(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NoBomba As Int32, ByRef NoMangueira As Int32) As Int32
    Function _obterEnderecoLogicoPorBombaEMangueira(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NoBomba As Int32, ByRef NoMangueira As Int32) As String
    Function _obterDataDoUltimoAbastecimentoDoBico(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdBico As Int32) As DateTime
    Function _obterTanqueDoBico(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdBico As Int32) As Int32
    ''' <summary>
    ''' Answers with an Int32 rather than the Boolean that _existe returns. The sequence number is
    ''' taken ByRef alongside the user and Bico codes.
    ''' </summary>
    Function _existeQuebraContinuidadeEncerrante(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdBico As Int32, ByRef NoSequenciaDeEncerrante As Int32) As Int32
    Function _verificarBicosComDiscontinuidadeEncerrantesAntesDaInclusao(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdBico As Int32, ByRef NoSequenciaDeEncerrante As Int32) As Int32
    Function _obterBicosQueDeveraoSerBloqueados(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdAutomacaoBomba As Int32) As Common.DbDataReader
    Function _obterBicosQueDeveraoSerLiberados(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdAutomacaoBomba As Int32) As Common.DbDataReader
    Sub _atualizarIcBloqueadoPorFaltaDeCaixa(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdBico As Int32, ByRef IcBloqueadoPorFaltaDeCaixa As Boolean)
    ''' <summary>
    ''' Passes the whole release state for one Bico in a single call: CdCaixa, CdVeiculo as a
    ''' String, payment and due-date types, the automatic write-off flag, amount, discount, the
    ''' authorisation flag and the odometer. All of these are ByRef, so the implementation may write
    ''' back to any of them.
    ''' </summary>
    Sub _atulizarLiberacaoBico(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdBico As Int32, ByRef CdCaixa As Int32, ByRef CdVeiculo As String, ByRef NoTipoPagamento As Int32, ByRef NoTipoVencimento As Int32, ByRef IcBaixaAutomatica As Boolean, ByRef VlAbastecimento As Decimal, ByRef TxDescontoAbastecimento As Decimal, ByRef FlAutorizarAbastecimento As Boolean, ByRef NoHodometro As Integer)
    ''' <summary>
    ''' Two overloads share this name and are told apart by arity. This one takes the number and
    ''' status ByVal. The next one adds NoMangueira and takes everything ByRef, so a call with four
    ''' arguments after BDados always binds to the second.
    ''' </summary>
    Sub _atualizarStatusPeloNumeroDaBico(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal NoBico As Int32, ByVal DeStatus As String)
    Sub _atualizarStatusPeloNumeroDaBico(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NoBico As Int32, ByRef NoMangueira As Int32, ByRef DeStatus As String)
    ''' <summary>
    ''' Selects the row by logical address rather than by code, the same key that
    ''' _obterBicoPorEnderecoLogico resolves.
    ''' </summary>
    Sub _atualizarStatusDoBico(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef DeEnderecoLogico As String, ByRef DeStatus As String)
    Sub _verificarBicosComQuebraContinuidadeEncerrantes(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdBico As Int32, ByRef NoSequenciaDeEncerrante As Int32)
    ''' <summary>
    ''' The record-level checksum members receive the whole BicoBO. The table-level pair that
    ''' follows takes only BDados and so works on the table as a whole.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef BicoBO As BicoBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef BicoBO As BicoBO) As Boolean
    ''' <summary>
    ''' Takes a product code and no Bico code, so the price change is keyed by product for the given
    ''' user.
    ''' </summary>
    Sub _alterarPrecoBico(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdProduto As Int32)
    Function _atribuirSequenciaDeEncerranteAoBico(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdBico As Int32) As Int32
    Sub _atualizarBicoComQuebraContinuidadeEncerrantes(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32)
    Sub _reenviarPrecoParaBicos(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32)
    Sub _enviarPrecoParaBicos(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal CdProduto As Int32)
    ''' <summary>
    ''' From here the members take BDados ByVal rather than ByRef, so an implementation cannot
    ''' replace the caller's variable with a different instance.
    ''' </summary>
    Sub _atualizarResponsabilidades(ByVal BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal CdBico As Int32, ByVal CdCaixa As Int32)
    Function _obterUltimoCaixaQueAssumiuResponsabilidade(ByVal BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal CdBico As Int32, ByVal CdCaixaAtual As Int32) As Int32
    ''' <summary>
    ''' Keyed by the logical address String instead of CdBico, and returns the reading as a Decimal.
    ''' </summary>
    Function _obterUltimoEncerranteEletronico(ByVal BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal DeEnderecoLogicoBico As String) As Decimal
    Sub _excluirResponsabilidadeDeCaixaFechado(ByVal BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32)
    Function _consultarBicosSemCaixaQueNaoEstaoBloqueado(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32) As Common.DbDataReader
    Function _obterTipoControleResponsabilidadeDoBico(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal CdBico As Int32) As Int32
    Function _verificaSeHouveTrocaDeTurno(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal CdCaixa As Int32) As Boolean
    ''' <summary>
    ''' Both ends of the DtInicial–DtFinal range are required, unlike the optional date filters
    ''' elsewhere that default to Nothing.
    ''' </summary>
    Function _obterControleDeEncerrante(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As DateTime, ByVal DtFinal As DateTime) As Common.DbDataReader
    ''' <summary>
    ''' Here IcBicoAtivo is required and has no -1 default as it does in _consultar, so every call
    ''' must choose a value.
    ''' </summary>
    Function _obterQuantidadeDeBico(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal IcBicoAtivo As Integer) As Int32
    Function _bicosComRemanescente(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) As Common.DbDataReader
    ''' <summary>
    ''' Takes a single closing date instead of a range.
    ''' </summary>
    Function _encerranteInicialFinalEVenda(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal DtFechamento As Date) As Common.DbDataReader
    Function _tanquesLigadosAoBico(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdBico As Integer) As Common.DbDataReader
End Interface
