' Declares the contract a data-access class must meet for ParametroBO records and the database
' behind them. It covers create, read, update and delete, several Integer counters and checksums,
' an error log entry, trigger management and a long series of numbered structure-update steps.
' Every member takes a BancoDeDados, and all but two take it ByRef, so that object is the shared
' state threaded through each call. Reads come back as open DbDataReader objects from
' System.Data.Common that the caller must consume and close. Declaration order has no meaning at
' run time, so the caller fixes any sequence among these calls.
Imports System.Data.Common

''' <summary>
''' All members are implicitly Public, and every implementing class must supply each one through an
''' Implements clause. Adding, removing or re-typing a member therefore breaks every implementer
''' until it is updated, and it breaks every caller that uses the changed member.
''' </summary>
Public Interface IParametroDAL

#Region "Métodos CRUD"
    ''' <summary>
    ''' Returns a plain Integer, so it cannot report "nothing found" as Nothing: in Visual Basic,
    ''' returning Nothing from an Integer function yields 0. A caller that treats 0 as a valid
    ''' identifier cannot tell it from an empty result unless the implementation throws instead.
    ''' </summary>
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Hands back an open DbDataReader rather than materialized rows. The caller owns it and must
    ''' close or dispose it. In ADO.NET an open reader normally keeps its connection busy, so
    ''' running another command through the same BancoDeDados before closing it can fail on
    ''' providers without multiple active result sets.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados) As DbDataReader
    ''' <summary>
    ''' Has the same parameter list and return type as _consultar, so nothing in the contract
    ''' separates the two. Which rows each yields is decided by the implementation and by any state
    ''' already carried in BDados. The same ownership rule applies to the returned reader.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados) As DbDataReader
    ''' <summary>
    ''' Both arguments are ByRef, so the implementation may assign a new object to the caller's
    ''' ParametroBO or BancoDeDados variable, and the caller sees that replacement after the call.
    ''' The signature does not rule out passing Nothing for ParametroBO, so callers cannot count on
    ''' any particular handling of it.
    ''' </summary>
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ParametroBO As ParametroBO)
    ''' <summary>
    ''' Has the exact signature of _incluir, so calling one in place of the other raises no
    ''' compile-time error. The choice between insert and update rests entirely on the caller.
    ''' </summary>
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ParametroBO As ParametroBO)
    ''' <summary>
    ''' Takes no record or key, unlike _incluir and _alterar. Whatever identifies what is removed
    ''' must already be held by BDados or by the implementing object before the call.
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados)
    ''' <summary>
    ''' Returns a Boolean and takes no key argument, so, as with _excluir, the row being tested is
    ''' chosen by state outside the parameter list. A Boolean function that returns Nothing gives
    ''' False, so a missing result and a negative answer look the same to the caller.
    ''' </summary>
    Function _existe(ByRef BDados As BancoDeDados) As Boolean
#End Region

    ''' <summary>
    ''' Returns an Integer with no selection argument. If the implementation returns Nothing, the
    ''' caller receives 0, so 0 cannot be told apart from an absent value unless the implementation
    ''' throws.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' DateTime is a value type, so this function can never return a null reference. An
    ''' implementation that returns Nothing produces DateTime.MinValue. The signature carries no
    ''' time-zone information, so callers comparing the result with local clock values get whatever
    ''' DateTime.Kind the implementation sets.
    ''' </summary>
    Function _obterDataHoraNoServidor(ByRef BDados As BancoDeDados) As DateTime
    ''' <summary>
    ''' Its Integer result has the same type as the NoUltimaAtualizacao parameter of the five
    ''' writers below, so a value read here fits them without conversion. A caller that adds 1 to a
    ''' value of 2,147,483,647 gets an OverflowException, because Visual Basic checks integer
    ''' overflow by default.
    ''' </summary>
    Function _obterNoUltimaAtualizacao(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Unlike most members, the four values after BDados are ByVal, so the implementation cannot
    ''' alter the caller's variables. The String type does not exclude Nothing or empty text for
    ''' DsErro, and the contract says nothing about either case. Callers that want a readable log
    ''' entry should supply actual text.
    ''' </summary>
    Sub _atualizarLogNoBancoBrivilio(ByRef BDados As BancoDeDados, IdCliente As Integer, IdModuloSistema As Integer, DsErro As String, IcResultado As Boolean)
    ''' <summary>
    ''' Returns an Integer identifier and takes no key or filter, so how it selects that value lives
    ''' entirely in the implementation. As with the other Integer functions, a Nothing return
    ''' reaches the caller as 0.
    ''' </summary>
    Function ObterIdLogErros(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' This and the next four writers share one shape: BDados plus a single ByVal Integer. Because
    ''' the signatures are identical, the compiler cannot catch a call to the wrong one of the five,
    ''' and only the method name decides which stored counter changes.
    ''' </summary>
    Sub _atualizarUltimaAtualizacaoNaTabelaParamtro(ByRef BDados As BancoDeDados, NoUltimaAtualizacao As Integer)
    Sub _atualizarUltimaAtualizacaoRecebidaNaTabelaParamtro(ByRef BDados As BancoDeDados, NoUltimaAtualizacao As Integer)
    Sub _atualizarUltimaAtualizacaoEnviadaNaTabelaParamtro(ByRef BDados As BancoDeDados, NoUltimaAtualizacao As Integer)
    ''' <summary>
    ''' The two exclusion writers differ only in the order of the words Servidor and Local within
    ''' their names. With identical parameter lists, mixing them up compiles cleanly, so check the
    ''' name at each call site.
    ''' </summary>
    Sub _atualizarUltimaExclusaoLidaServidorProcessadaLocalNaTabelaParamtro(ByRef BDados As BancoDeDados, NoUltimaAtualizacao As Integer)
    Sub _atualizarUltimaExclusaoLidaLocalProcessadaServidorNaTabelaParamtro(ByRef BDados As BancoDeDados, NoUltimaAtualizacao As Integer)

    ''' <summary>
    ''' Record-level checksum writer. It receives the ParametroBO ByRef, so an implementation can
    ''' replace the object the caller's variable refers to, and the caller sees the replacement. Its
    ''' table-level sibling below takes no record at all.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ParametroBO As ParametroBO)
    ''' <summary>
    ''' Table-wide variant with no record argument. Anything it works on has to be reached through
    ''' BDados or through the implementing object.
    ''' </summary>
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    ''' <summary>
    ''' Returns a Boolean, and a Nothing return converts to False, so a failed check and an
    ''' implementation that returned nothing look alike to the caller. By signature it pairs with
    ''' _atualizarCheckSumDeTabelaPAF, which takes the same single argument.
    ''' </summary>
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    ''' <summary>
    ''' Takes the record ByRef like its writer counterpart, so a validation call can also replace
    ''' the caller's ParametroBO. Callers that need their variable unchanged should not assume this
    ''' check only reads.
    ''' </summary>
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ParametroBO As ParametroBO) As Boolean

    ''' <summary>
    ''' Read side of the version pair: it returns the Integer type that
    ''' _AtualizarNoVersaoDoSistemaNoBanco accepts. A Nothing return arrives as 0, which is below
    ''' every number in the structure-step names, so a test such as "stored &lt; 1356" or "stored
    ''' &lt; 1674" is then true for each of them.
    ''' </summary>
    Function _obterNoVersaoDoSistemaNoBanco(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' Receives the table name as a plain String, and the type does not exclude Nothing, empty text
    ''' or a name absent from the database. Any validation of the name is up to the implementation.
    ''' </summary>
    Sub _verificaSeNaoExistirCampoIcSincronizadoCria(ByRef BDados As BancoDeDados, NmTabela As String)
    ''' <summary>
    ''' Returns a reader over rows for one named table, under the same caller-owned reader rules as
    ''' _consultar. Its output is the kind of per-table information that the String parameters of
    ''' the two trigger-creation members below expect alongside the table name.
    ''' </summary>
    Function _obterRelacaoDosCamposQueSaoChavePrimariaDaTabela(ByRef BDados As BancoDeDados, NmTabela As String) As DbDataReader
    ''' <summary>
    ''' Takes no filter, so it returns a reader across whatever tables the implementation selects.
    ''' Its rows can supply NmTabela values to the per-table members here. Close the reader before
    ''' making those calls on the same connection if the provider allows only one active reader.
    ''' </summary>
    Function _obterTabelasQuePossuiChavePrimaria(ByRef BDados As BancoDeDados) As DbDataReader
    ''' <summary>
    ''' Takes the key columns as a single String, DsCampoChavesDaTabela, rather than as a
    ''' collection. A table with several key columns therefore needs them packed into one text
    ''' value, in whatever format the implementation parses.
    ''' </summary>
    Sub _criarTriggerInclusaoEAlteracao(ByRef BDados As BancoDeDados, NmTabela As String, DsCampoChavesDaTabela As String)
    ''' <summary>
    ''' Has the same shape as _criarTriggerInclusaoEAlteracao, two Strings after BDados, so swapping
    ''' the second argument between the two calls compiles without complaint.
    ''' </summary>
    Sub _criarTriggerExclusao(ByRef BDados As BancoDeDados, NmTabela As String, NmTabelaColunaPK As String)
    ''' <summary>
    ''' Returns a reader over tables with no filter, under the same ownership rule as the other
    ''' reader-returning members. A caller can walk it and pass each name to
    ''' _excluirTriggerDaTabela, closing the reader first if the provider allows only one open
    ''' reader per connection.
    ''' </summary>
    Function _obterTabelaQuePossuiTrigger(ByRef BDados As BancoDeDados) As DbDataReader
    Sub _excluirTriggerDaTabela(ByRef BDados As BancoDeDados, NmTabela As String)
    ''' <summary>
    ''' This member and the other _criar trigger members that take only BDados receive no table name
    ''' or trigger text. Those details therefore come from the implementation or from BDados, and
    ''' changing them means changing the implementing class rather than any caller.
    ''' </summary>
    Sub _criarTCancelarNotaSaida(ByRef BDados As BancoDeDados)
    Sub _criarTriggerNotaSaidaIntegracao(ByRef BDados As BancoDeDados)
    Sub _criarTriggerNotaSaidaCancelamentoIntegracao(ByRef BDados As BancoDeDados)
    Sub _criarTriggerNotaSaidaInutilizacaoIntegracao(ByRef BDados As BancoDeDados)
    Sub _criarTriggerSangriaIntegracao(ByRef BDados As BancoDeDados)
    Sub _criarTriggerRecebimentoIntegracao(ByRef BDados As BancoDeDados)
    ''' <summary>
    ''' The one member here that accepts free-form SQL text from the caller. The implementation is
    ''' given whatever string is passed, so the caller is responsible for that text and for any
    ''' values built into it.
    ''' </summary>
    Sub _executaQueryTarefaBD(ByRef BDados As BancoDeDados, Sql As String)
    Sub _criarTriggerPrecoFidelidade(ByRef BDados As BancoDeDados)

    ''' <summary>
    ''' Write side of the version pair with _obterNoVersaoDoSistemaNoBanco. The interface does not
    ''' link the stored number to the structure steps below, so callers keep the two consistent by
    ''' completing every step for a version before recording that number.
    ''' </summary>
    Sub _AtualizarNoVersaoDoSistemaNoBanco(ByRef BDados As BancoDeDados, NoVersaoDoSistema As Integer)

    ''' <summary>
    ''' The numbered structure-update members start here. Each takes only BDados, so a step carries
    ''' no input of its own. The number in its name and any ParteN suffix are the only ordering
    ''' information, and the interface enforces no order. The first three use the _Atualizar prefix,
    ''' the rest _obterComando or _ObterComando, and all are Subs.
    ''' </summary>
    Sub _AtualizarEstruturaDoBancoParaVersao1356(ByRef BDados As BancoDeDados)
    Sub _AtualizarEstruturaDoBancoParaVersao1357(ByRef BDados As BancoDeDados)
    Sub _AtualizarEstruturaDoBancoParaVersao1360(ByRef BDados As BancoDeDados)
    ''' <summary>
    ''' Despite the _obterComando prefix, these are Subs, so no command text comes back to the
    ''' caller. Any effect happens through BDados or inside the implementation, and a failure can
    ''' reach the caller only as an exception.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1370Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1370Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1371Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1371Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1372(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1373Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1373Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1377Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1377Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1377Parte3(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1378(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1379(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1381(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1383(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1386Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1386Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1388(ByRef BDados As BancoDeDados)
    ''' <summary>
    ''' An unsuffixed 1400 step and a 1400Parte1 step are both declared as distinct members. A
    ''' caller handling version 1400 decides whether to call each and in what order.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1400(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1400Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1400Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1402(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1403(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1407Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1407Parte2(ByRef BDados As BancoDeDados)
    ''' <summary>
    ''' Members named _ObterComandoExcluirTabela... are interleaved with the 1407 parts. Visual
    ''' Basic names are case-insensitive, so the capital O is not a separate identifier, but every
    ''' Implements clause must still name the member with its exact spelling.
    ''' </summary>
    Sub _ObterComandoExcluirTabelaParaVersao1407Parte3(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1407Parte4(ByRef BDados As BancoDeDados)
    Sub _ObterComandoExcluirTabelaParaVersao1407Parte5(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1407Parte6(ByRef BDados As BancoDeDados)
    ''' <summary>
    ''' Its name carries 1408, yet it sits among the 1407 parts. Declaration order is not executed,
    ''' so the caller decides which upgrade runs it; when tracing the 1407 and 1408 upgrades, check
    ''' the call site rather than this list.
    ''' </summary>
    Sub _ObterComandoExcluirTabelaParaVersao1408Parte7(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1407Parte8(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1408(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1411(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1419Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1419Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1426(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1428Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1428Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1432Parte1(ByRef BDados As BancoDeDados)
    Sub _ObterComandoExcluirTabelaParaVersao1432Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1432Parte3(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1432Parte4(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1432Parte5(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1432Parte6(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1436Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1436Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1437Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1437Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1442Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1442Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1442Parte3(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1444(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1445(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1448(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte3(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte4(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte5(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte6(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte7(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1460Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1460Parte3(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1460Parte5(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1465(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1467Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1467Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1467Parte3(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1470(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1472Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1472Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1472Parte3(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1472Parte4(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1473Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1474Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1477Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1477Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1478Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1480Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1483Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1484Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1484Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1484Parte3(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1485Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1485Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1486Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1486Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1488Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1489Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1490Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1491Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1491Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1491Parte3(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1494Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1494Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1495Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1495Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1498Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1498Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1503Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1503Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1505Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1510Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1510Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1510Parte3(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1512Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1512Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1513Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1514Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1514Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1514Parte3(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1516Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1516Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1519Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1519Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1519Parte3(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1520Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1520Parte3(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1520Parte4(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1520Parte5(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1521Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1521Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte3(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte4(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte5(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte6(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte7(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1527Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1528Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1528Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1528Parte3(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1528Parte4(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1529Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1532Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1533Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1534Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1534Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1534Parte3(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1535Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1537Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1537Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1540Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1540Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte3(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte4(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte5(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte6(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte7(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1548Parte1(ByRef BDados As BancoDeDados)
    ''' <summary>
    ''' Unlike nearly every other member, BDados is ByVal here. Assigning a new BancoDeDados to the
    ''' parameter inside the implementation does not reach the caller, whereas it would for the
    ''' ByRef members.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1549Parte1(BDados As BancoDeDados)
    ''' <summary>
    ''' The only structure step with an extra argument: a database-name String, passed ByVal along
    ''' with BDados. Callers must supply it explicitly, and the String type does not exclude Nothing
    ''' or empty text.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1549Parte3(BDados As BancoDeDados, NmDataBase As String)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1550Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1550Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1551Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1551Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1552Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1555Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1555Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1558Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1559Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1562Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1562Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1566Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1569Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1569Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1570Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1572Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1573Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1575Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1576Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1576Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1576Parte3(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1581Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1582Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1588Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1588Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1590Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1590Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1593Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1593Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1594Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1595Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1596Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1596Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1597Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1598Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1599Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1599Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1599Parte3(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1600Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1601Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1602Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1602Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1602Parte3(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1603Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1603Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1606Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1607Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1613Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1614Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1614Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1614Parte3(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1617Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1617Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1617Parte3(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1618Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1618Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte3(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte4(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte5(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte6(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1621Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte3(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte4(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte5(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte6(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte7(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte8(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1624Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1626Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1627Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1629Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1633Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1633Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1634Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1634Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1635Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1635Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1636Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1636Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1636Parte3(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1637Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1639Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1639Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1639Parte3(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1639Parte4(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1640Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1642Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1642Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1642Parte3(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1642Parte4(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1644Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1644Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1645Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1645Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1646Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1646Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1646Parte3(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1647Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1648Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1648Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1649Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1649Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1649Parte3(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1649Parte4(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1649Parte5(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1649Parte6(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1649Parte7(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1651Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1651Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1651Parte3(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1651Parte4(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1652Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1653Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1654Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1654Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1654Parte3(ByRef BDados As BancoDeDados)
    ''' <summary>
    ''' Version 1655 is split into twelve parts, Parte1 through Parte12, all with one signature. A
    ''' skipped or reordered call among them is therefore not caught at compile time.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte3(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte4(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte5(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte6(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte7(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte8(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte9(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte10(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte11(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte12(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1656Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1656Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1656Parte3(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1656Parte4(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1656Parte5(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1657Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1657Parte2(ByRef BDados As BancoDeDados)
    ''' <summary>
    ''' Version 1658 has the longest run of parts here, Parte1 through Parte23. As with the other
    ''' split versions, identical signatures mean that only the caller's sequence of calls
    ''' determines the order in which the parts run.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte3(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte4(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte5(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte6(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte7(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte8(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte9(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte10(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte11(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte12(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte13(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte14(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte15(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte16(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte17(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte18(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte19(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte20(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte21(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte22(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte23(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1659Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1659Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1659Parte3(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1659Parte4(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1660Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1660Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1660Parte3(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1660Parte4(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1661Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1662Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1662Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1662Parte3(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1663Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1663Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1664Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1664Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte3(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte4(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte5(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte6(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte7(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte8(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte9(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1667Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1668Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1669Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1669Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1670Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1670Parte2(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1671Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1674Parte1(ByRef BDados As BancoDeDados)
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1674Parte2(ByRef BDados As BancoDeDados)
    ''' <summary>
    ''' Last declared structure step. Any further step added to this interface forces every
    ''' implementing class to supply a matching method before the project compiles again.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1674Parte3(ByRef BDados As BancoDeDados)

End Interface
