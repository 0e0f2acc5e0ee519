' Applies server-requested deletions to the local database for thirteen record types, with one
' private function per type, all built the same way. Each function splits the sync entry's DsChave
' on semicolons into that type's key fields and loads the local record through its BP class. If
' the record is found, the function binds it to LocalBDados, re-reads it, sets IcSincronizando and
' deletes it. The sync entry is then removed on the server with _excluirSincronizacaoServidor,
' whether or not a local record was found. Any exception raises Andamento with the Erro state, is
' written to the "Sincronizacao" text log and makes the function return False.
Imports BriviLio.Valor.Comum

Partial Public Class AtualizacaoBP

    'Exclusão de Contas a Receber da Receita
    Private Function _excluirContaAReceberDeReceitaLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        ' Stays False unless every step in the Try finishes. True means the server entry was
        ' removed, not necessarily that a local row was deleted.
        Dim vResultado As Boolean

        Try
            Dim vVetorDsChave() As String
            Dim vIdEmpresa As String
            Dim vCdReceita As String
            Dim vSqConta As String

            Dim vContaAReceberDeReceitaBP As New ContaAReceberDeReceitaBP(LocalBDados, usuarioVO)
            Dim vContaAReceberDeReceitaBO As New ContaAReceberDeReceitaBO(LocalBDados)

            ' DsChave carries vIdEmpresa, vCdReceita and vSqConta in that order, separated by
            ' semicolons. For "1;20;3" the fields become "1", "20" and "3". With only "1;20",
            ' reading index 2 throws, the Catch reports it, and the server entry is kept. Extra
            ' trailing fields are ignored. An empty middle field, as in "1;;3", is passed on as an
            ' empty string.
            vVetorDsChave = SincronizacaoBO.DsChave.Split(";"c)

            vIdEmpresa = vVetorDsChave(0)
            vCdReceita = vVetorDsChave(1)
            vSqConta = vVetorDsChave(2)

            ' The key parts go to _obter as strings, in split order. The BO created above is
            ' replaced by whatever _obter returns, and Nothing means no local row matches the key.
            vContaAReceberDeReceitaBO = vContaAReceberDeReceitaBP._obter(vIdEmpresa, vCdReceita, vSqConta)

            'Deve verificar se existe antes de deletar
            If vContaAReceberDeReceitaBO IsNot Nothing Then

                ' The object returned by _obter is pointed at LocalBDados before it is re-read and
                ' deleted. Every function in this class uses this same order: bind, consult, flag,
                ' delete.
                vContaAReceberDeReceitaBO.DefinirBDados(LocalBDados)

                ' Re-reads the record through the object's own query after binding, so _excluir
                ' runs on the object as loaded here.
                vContaAReceberDeReceitaBO._consultar()

                ' The flag is set after _consultar and right before _excluir, so it is the value
                ' the object carries into the delete.
                vContaAReceberDeReceitaBO.IcSincronizando = True

                vContaAReceberDeReceitaBO._excluir()

            End If

            ' This call sits outside the If, so a key with no local row still clears the server
            ' entry and counts as success. If this call throws, the local delete above has already
            ' happened, yet the function returns False.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            vResultado = True

        Catch ex As Exception
            ' Reports the failure with the counts the caller passed in, the table name and the
            ' exception message, using the Erro state.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ContaAReceberDeReceita", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            ' The full exception goes to the text log under "Sincronizacao", in addition to the
            ' event raised above.
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            vResultado = False

        End Try

        Return vResultado
    End Function

    'Exclusão de Contas a Receber
    Private Function _excluirContaAReceberLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        ' Follows the same result rule as the other functions: False only when something inside
        ' the Try throws.
        Dim vResultado As Boolean

        Try
            Dim vVetorDsChave() As String
            Dim vSqConta As String
            Dim vSqMovimentoCaixa As String

            Dim vContaAReceberBP As New ContaAReceberBP(LocalBDados, usuarioVO)
            Dim vContaAReceberBO As New ContaAReceberBO(LocalBDados)

            ' The key layout is vSqConta, then vSqMovimentoCaixa. "7;15" gives "7" and "15". A
            ' single field "7" makes index 1 fail, so the function returns False without touching
            ' the server entry.
            vVetorDsChave = SincronizacaoBO.DsChave.Split(";"c)

            vSqConta = vVetorDsChave(0)
            vSqMovimentoCaixa = vVetorDsChave(1)

            ' The two-part key is passed to _obter in split order. A null return skips the local
            ' delete but not the server cleanup.
            vContaAReceberBO = vContaAReceberBP._obter(vSqConta, vSqMovimentoCaixa)

            'Deve verificar se existe antes de deletar
            If vContaAReceberBO IsNot Nothing Then

                vContaAReceberBO.DefinirBDados(LocalBDados)

                vContaAReceberBO._consultar()

                ' As in the other functions, the flag is set only after the record is re-read.
                vContaAReceberBO.IcSincronizando = True

                vContaAReceberBO._excluir()

            End If

            ' The server entry is cleared even when no local ContaAReceber matched.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            vResultado = True

        Catch ex As Exception
            ' The error text names the ContaAReceber table, so the progress listener can tell
            ' which deletion failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ContaAReceber", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            vResultado = False

        End Try

        Return vResultado
    End Function

    'Exclusão de Contas a Pagar de Nota de Entrada
    Private Function _excluirContaAPagarDeNotaEntradaLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim vResultado As Boolean

        Try
            Dim vVetorDsChave() As String
            Dim vSqPagamento As String
            Dim vIdEmpresa As String
            Dim vTpRecebimento As String
            Dim vIdFornecedor As String
            Dim vSqNotaEntrada As String

            Dim vContaAPagarDeNotaEntradaBP As New ContaAPagarDeNotaEntradaBP(LocalBDados, usuarioVO)
            Dim vContaAPagarDeNotaEntradaBO As New ContaAPagarDeNotaEntradaBO(LocalBDados)

            ' There are five fields, in this order: vSqPagamento, vIdEmpresa, vTpRecebimento,
            ' vIdFornecedor, vSqNotaEntrada. Unlike most keys here, the sequence comes first, so
            ' fields written in another order would reach _obter in the wrong positions. For
            ' "4;1;P;88;12" the values are "4", "1", "P", "88" and "12".
            vVetorDsChave = SincronizacaoBO.DsChave.Split(";"c)

            vSqPagamento = vVetorDsChave(0)
            vIdEmpresa = vVetorDsChave(1)
            vTpRecebimento = vVetorDsChave(2)
            vIdFornecedor = vVetorDsChave(3)
            vSqNotaEntrada = vVetorDsChave(4)

            ' All five parts are required. A DsChave with four fields fails at index 4 and is
            ' reported as an error instead of being skipped.
            vContaAPagarDeNotaEntradaBO = vContaAPagarDeNotaEntradaBP._obter(vSqPagamento, vIdEmpresa, vTpRecebimento, vIdFornecedor, vSqNotaEntrada)

            'Deve verificar se existe antes de deletar
            If vContaAPagarDeNotaEntradaBO IsNot Nothing Then

                vContaAPagarDeNotaEntradaBO.DefinirBDados(LocalBDados)

                vContaAPagarDeNotaEntradaBO._consultar()

                vContaAPagarDeNotaEntradaBO.IcSincronizando = True

                ' Deletion happens only for a found record. The server entry is removed below
                ' either way.
                vContaAPagarDeNotaEntradaBO._excluir()

            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            vResultado = True

        Catch ex As Exception
            ' This is reached for a short key, a failure in _obter, _consultar or _excluir, or a
            ' failing server cleanup. Each of these yields False.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ContaAPagarDeNotaEntrada", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            vResultado = False

        End Try

        Return vResultado
    End Function

    'Exclusão de Contas a Pagar de Despesa
    Private Function _excluirContaAPagarDeDespesaLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim vResultado As Boolean

        Try
            Dim vVetorDsChave() As String
            Dim vIdEmpresa As String
            Dim vCdDespesa As String
            Dim vSqConta As String

            Dim vContaAPagarDeDespesaBP As New ContaAPagarDeDespesaBP(LocalBDados, usuarioVO)
            Dim vContaAPagarDeDespesaBO As New ContaAPagarDeDespesaBO(LocalBDados)

            ' Uses the same three-part layout as ContaAReceberDeReceita, with vCdDespesa in the
            ' middle. "2;305;9" yields "2", "305" and "9".
            vVetorDsChave = SincronizacaoBO.DsChave.Split(";"c)

            vIdEmpresa = vVetorDsChave(0)
            vCdDespesa = vVetorDsChave(1)
            vSqConta = vVetorDsChave(2)

            ' Returns Nothing when no local record matches the three parts. That path still
            ' reaches the server cleanup and returns True.
            vContaAPagarDeDespesaBO = vContaAPagarDeDespesaBP._obter(vIdEmpresa, vCdDespesa, vSqConta)

            'Deve verificar se existe antes de deletar
            If vContaAPagarDeDespesaBO IsNot Nothing Then

                vContaAPagarDeDespesaBO.DefinirBDados(LocalBDados)

                vContaAPagarDeDespesaBO._consultar()

                vContaAPagarDeDespesaBO.IcSincronizando = True

                ' Runs with IcSincronizando already True, after the re-read above.
                vContaAPagarDeDespesaBO._excluir()

            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            vResultado = True

        Catch ex As Exception
            ' Any failure, including a short key or an error raised by _excluir, ends here and
            ' yields False.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ContaAPagarDeDespesa", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            vResultado = False

        End Try

        Return vResultado
    End Function

    'Exclusão de Contas a Pagar
    Private Function _excluirContaAPagarLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim vResultado As Boolean

        Try
            Dim vVetorDsChave() As String
            Dim vSqConta As String
            Dim vSqMovimentoCaixa As String

            Dim vContaAPagarBP As New ContaAPagarBP(LocalBDados, usuarioVO)
            Dim vContaAPagarBO As New ContaAPagarBO(LocalBDados)

            ' Uses the same two-part layout as ContaAReceber: vSqConta, then vSqMovimentoCaixa.
            vVetorDsChave = SincronizacaoBO.DsChave.Split(";"c)

            vSqConta = vVetorDsChave(0)
            vSqMovimentoCaixa = vVetorDsChave(1)

            ' Only a non-null result leads to the delete below.
            vContaAPagarBO = vContaAPagarBP._obter(vSqConta, vSqMovimentoCaixa)

            'Deve verificar se existe antes de deletar
            If vContaAPagarBO IsNot Nothing Then

                vContaAPagarBO.DefinirBDados(LocalBDados)

                vContaAPagarBO._consultar()

                vContaAPagarBO.IcSincronizando = True

                vContaAPagarBO._excluir()

            End If

            ' A throw here after a successful local delete still returns False, so the caller sees
            ' a failure even though the local row is gone.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            vResultado = True

        Catch ex As Exception
            ' The counts are passed through unchanged. This function does not advance
            ' QtRegistroProcessado itself.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ContaAPagar", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            vResultado = False

        End Try

        Return vResultado
    End Function

    'Exclusão de Consumo em Comanda Eletrônica
    Private Function _excluirConsumoComandaEletronicaLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim vResultado As Boolean

        Try
            Dim vVetorDsChave() As String
            Dim vIdEmpresa As String
            Dim vIdComanda As String
            Dim vSqConsumo As String

            Dim vConsumoComandaEletronicaBP As New ConsumoComandaEletronicaBP(LocalBDados, usuarioVO)
            Dim vConsumoComandaEletronicaBO As New ConsumoComandaEletronicaBO(LocalBDados)

            ' There are three fields: vIdEmpresa, vIdComanda, vSqConsumo. "1;40;2" passes "1",
            ' "40" and "2" to _obter.
            vVetorDsChave = SincronizacaoBO.DsChave.Split(";"c)

            vIdEmpresa = vVetorDsChave(0)
            vIdComanda = vVetorDsChave(1)
            vSqConsumo = vVetorDsChave(2)

            vConsumoComandaEletronicaBO = vConsumoComandaEletronicaBP._obter(vIdEmpresa, vIdComanda, vSqConsumo)

            'Deve verificar se existe antes de deletar
            If vConsumoComandaEletronicaBO IsNot Nothing Then

                vConsumoComandaEletronicaBO.DefinirBDados(LocalBDados)

                vConsumoComandaEletronicaBO._consultar()

                vConsumoComandaEletronicaBO.IcSincronizando = True

                ' Deletes the record matched by all three key parts, with the flag already set.
                vConsumoComandaEletronicaBO._excluir()

            End If

            ' The server entry is removed whether or not the record above was present.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            vResultado = True

        Catch ex As Exception
            ' The error event names the ConsumoComandaEletronica table.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ConsumoComandaEletronica", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            vResultado = False

        End Try

        Return vResultado
    End Function

    'Exclusão de Consulta de Cheque
    Private Function _excluirConsultaChequeLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim vResultado As Boolean

        Try
            Dim vVetorDsChave() As String
            Dim vIdEmpresa As String
            Dim vCdAgencia As String
            Dim vNuConta As String
            Dim vNuCheque As String

            Dim vConsultaChequeBP As New ConsultaChequeBP(LocalBDados, usuarioVO)
            Dim vConsultaChequeBO As New ConsultaChequeBO(LocalBDados)

            ' There are four fields: vIdEmpresa, vCdAgencia, vNuConta, vNuCheque. The values stay
            ' strings, and Split does not trim them. Leading zeros in "1;0012;00456;000789" and
            ' any surrounding spaces reach _obter unchanged.
            vVetorDsChave = SincronizacaoBO.DsChave.Split(";"c)

            vIdEmpresa = vVetorDsChave(0)
            vCdAgencia = vVetorDsChave(1)
            vNuConta = vVetorDsChave(2)
            vNuCheque = vVetorDsChave(3)

            ' A DsChave with three fields fails at index 3 before this lookup runs.
            vConsultaChequeBO = vConsultaChequeBP._obter(vIdEmpresa, vCdAgencia, vNuConta, vNuCheque)

            'Deve verificar se existe antes de deletar
            If vConsultaChequeBO IsNot Nothing Then

                vConsultaChequeBO.DefinirBDados(LocalBDados)

                vConsultaChequeBO._consultar()

                vConsultaChequeBO.IcSincronizando = True

                vConsultaChequeBO._excluir()

            End If

            ' The server entry is cleared after the optional local delete, still inside the Try.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            vResultado = True

        Catch ex As Exception
            ' The error event names the ConsultaCheque table.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ConsultaCheque", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            vResultado = False

        End Try

        Return vResultado
    End Function

    'Exclusão de Conferência de Pagamento
    Private Function _excluirConPagLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim vResultado As Boolean

        Try
            Dim vVetorDsChave() As String
            Dim vIdEmpresa As String
            Dim vSqMovimentoCaixa As String

            Dim vConPagBP As New ConPagBP(LocalBDados, usuarioVO)
            Dim vConPagBO As New ConPagBO(LocalBDados)

            ' There are two fields, vIdEmpresa then vSqMovimentoCaixa. ContaAReceber and
            ' ContaAPagar also use vSqMovimentoCaixa, but there it follows vSqConta rather than
            ' vIdEmpresa.
            vVetorDsChave = SincronizacaoBO.DsChave.Split(";"c)

            vIdEmpresa = vVetorDsChave(0)
            vSqMovimentoCaixa = vVetorDsChave(1)

            ' A missing local record leaves the If skipped and the result still True.
            vConPagBO = vConPagBP._obter(vIdEmpresa, vSqMovimentoCaixa)

            'Deve verificar se existe antes de deletar
            If vConPagBO IsNot Nothing Then

                vConPagBO.DefinirBDados(LocalBDados)

                vConPagBO._consultar()

                vConPagBO.IcSincronizando = True

                ' Runs only after DefinirBDados, _consultar and the flag, in that order.
                vConPagBO._excluir()

            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            vResultado = True

        Catch ex As Exception
            ' The error event names the ConPag table.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ConPag", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            vResultado = False

        End Try

        Return vResultado
    End Function

    'Exclusão de Conferência de Para Coleta com Sangria
    Private Function _excluirConferenciaDeColetaDeSangriaLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim vResultado As Boolean

        Try
            Dim vVetorDsChave() As String
            Dim vIdEmpresa As String
            Dim vSqSangria As String

            Dim vConferenciaDeColetaDeSangriaBP As New ConferenciaDeColetaDeSangriaBP(LocalBDados, usuarioVO)
            Dim vConferenciaDeColetaDeSangriaBO As New ConferenciaDeColetaDeSangriaBO(LocalBDados)

            ' There are two fields, vIdEmpresa then vSqSangria. "3;57" gives "3" and "57", and "3"
            ' alone fails at index 1.
            vVetorDsChave = SincronizacaoBO.DsChave.Split(";"c)

            vIdEmpresa = vVetorDsChave(0)
            vSqSangria = vVetorDsChave(1)

            ' The lookup uses both parts. A null result means nothing to delete locally.
            vConferenciaDeColetaDeSangriaBO = vConferenciaDeColetaDeSangriaBP._obter(vIdEmpresa, vSqSangria)

            'Deve verificar se existe antes de deletar
            If vConferenciaDeColetaDeSangriaBO IsNot Nothing Then

                vConferenciaDeColetaDeSangriaBO.DefinirBDados(LocalBDados)

                vConferenciaDeColetaDeSangriaBO._consultar()

                vConferenciaDeColetaDeSangriaBO.IcSincronizando = True

                ' Deletes the record loaded above, with IcSincronizando set to True.
                vConferenciaDeColetaDeSangriaBO._excluir()

            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            vResultado = True

        Catch ex As Exception
            ' The error event names the ConferenciaDeColetaDeSangria table.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ConferenciaDeColetaDeSangria", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            vResultado = False

        End Try

        Return vResultado
    End Function

    'Exclusão de Condições de Uso para Correção do Cte
    Private Function _excluirCondicaoDeUsoCorrecaoCteLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim vResultado As Boolean

        Try
            Dim vVetorDsChave() As String
            Dim vIdEmpresa As String
            Dim vTpFinalidadeDoCte As String

            Dim vCondicaoDeUsoCorrecaoCteBP As New CondicaoDeUsoCorrecaoCteBP(LocalBDados, usuarioVO)
            Dim vCondicaoDeUsoCorrecaoCteBO As New CondicaoDeUsoCorrecaoCteBO(LocalBDados)

            ' There are two fields, vIdEmpresa then vTpFinalidadeDoCte. Both are handed over as
            ' text even when they look numeric.
            vVetorDsChave = SincronizacaoBO.DsChave.Split(";"c)

            vIdEmpresa = vVetorDsChave(0)
            vTpFinalidadeDoCte = vVetorDsChave(1)

            ' Nothing here means no local record has this pair, so the delete is skipped.
            vCondicaoDeUsoCorrecaoCteBO = vCondicaoDeUsoCorrecaoCteBP._obter(vIdEmpresa, vTpFinalidadeDoCte)

            'Deve verificar se existe antes de deletar
            If vCondicaoDeUsoCorrecaoCteBO IsNot Nothing Then

                vCondicaoDeUsoCorrecaoCteBO.DefinirBDados(LocalBDados)

                vCondicaoDeUsoCorrecaoCteBO._consultar()

                vCondicaoDeUsoCorrecaoCteBO.IcSincronizando = True

                ' Runs only for a record that _obter found.
                vCondicaoDeUsoCorrecaoCteBO._excluir()

            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            vResultado = True

        Catch ex As Exception
            ' The error event names the CondicaoDeUsoCorrecaoCte table.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela CondicaoDeUsoCorrecaoCte", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            vResultado = False

        End Try

        Return vResultado
    End Function

    'Exclusão de Conciliadora Cartão
    Private Function _excluirConciliadoraCartaoLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim vResultado As Boolean

        Try
            Dim vVetorDsChave() As String
            Dim vIdConciliadoraCartao As String

            Dim vConciliadoraCartaoBP As New ConciliadoraCartaoBP(LocalBDados, usuarioVO)
            Dim vConciliadoraCartaoBO As New ConciliadoraCartaoBO(LocalBDados)

            ' Only field 0 is read, so any further fields are ignored. Split on a non-null string
            ' always returns at least one element, so this is the one key here that cannot run
            ' short of fields.
            vVetorDsChave = SincronizacaoBO.DsChave.Split(";"c)

            vIdConciliadoraCartao = vVetorDsChave(0)

            ' The single-part key is passed to _obter as a string.
            vConciliadoraCartaoBO = vConciliadoraCartaoBP._obter(vIdConciliadoraCartao)

            'Deve verificar se existe antes de deletar
            If vConciliadoraCartaoBO IsNot Nothing Then

                vConciliadoraCartaoBO.DefinirBDados(LocalBDados)

                vConciliadoraCartaoBO._consultar()

                vConciliadoraCartaoBO.IcSincronizando = True

                vConciliadoraCartaoBO._excluir()

            End If

            ' The server cleanup follows the same rule as the other handlers: it runs whether or
            ' not a local record existed.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            vResultado = True

        Catch ex As Exception
            ' The error event names the ConciliadoraCartao table.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ConciliadoraCartao", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            vResultado = False

        End Try

        Return vResultado
    End Function

    'Exclusão de Conciliação OFX
    Private Function _excluirConciliacaoOFXLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim vResultado As Boolean

        Try
            Dim vVetorDsChave() As String
            Dim vIdConciliacaoOFX As String
            Dim vSqLancamento As String

            Dim vConciliacaoOFXBP As New ConciliacaoOFXBP(LocalBDados, usuarioVO)
            Dim vConciliacaoOFXBO As New ConciliacaoOFXBO(LocalBDados)

            ' There are two fields, vIdConciliacaoOFX then vSqLancamento. Unlike most keys here,
            ' there is no vIdEmpresa.
            vVetorDsChave = SincronizacaoBO.DsChave.Split(";"c)

            vIdConciliacaoOFX = vVetorDsChave(0)
            vSqLancamento = vVetorDsChave(1)

            ' Both parts select a single record. A null result skips the delete.
            vConciliacaoOFXBO = vConciliacaoOFXBP._obter(vIdConciliacaoOFX, vSqLancamento)

            'Deve verificar se existe antes de deletar
            If vConciliacaoOFXBO IsNot Nothing Then

                vConciliacaoOFXBO.DefinirBDados(LocalBDados)

                vConciliacaoOFXBO._consultar()

                vConciliacaoOFXBO.IcSincronizando = True

                ' Deletes the record after the re-read and with the flag set.
                vConciliacaoOFXBO._excluir()

            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            vResultado = True

        Catch ex As Exception
            ' The error event names the ConciliacaoOFX table.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ConciliacaoOFX", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            vResultado = False

        End Try

        Return vResultado
    End Function

    'Exclusão de Conciliação de Estoque dos Tanques
    Private Function _excluirConciliacaoEstoqueTanquesLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim vResultado As Boolean

        Try
            Dim vVetorDsChave() As String
            Dim vIdEmpresa As String
            Dim vDtConciliacao As String
            Dim vCdTanque As String

            Dim vConciliacaoEstoqueTanquesBP As New ConciliacaoEstoqueTanquesBP(LocalBDados, usuarioVO)
            Dim vConciliacaoEstoqueTanquesBO As New ConciliacaoEstoqueTanquesBO(LocalBDados)

            ' There are three fields: vIdEmpresa, vDtConciliacao, vCdTanque. The date stays the
            ' text it was written as and is handed to _obter without parsing, so no date
            ' conversion happens in this function.
            vVetorDsChave = SincronizacaoBO.DsChave.Split(";"c)

            vIdEmpresa = vVetorDsChave(0)
            vDtConciliacao = vVetorDsChave(1)
            vCdTanque = vVetorDsChave(2)

            ' The lookup uses all three parts in split order.
            vConciliacaoEstoqueTanquesBO = vConciliacaoEstoqueTanquesBP._obter(vIdEmpresa, vDtConciliacao, vCdTanque)

            'Deve verificar se existe antes de deletar
            If vConciliacaoEstoqueTanquesBO IsNot Nothing Then

                vConciliacaoEstoqueTanquesBO.DefinirBDados(LocalBDados)

                vConciliacaoEstoqueTanquesBO._consultar()

                vConciliacaoEstoqueTanquesBO.IcSincronizando = True

                ' Runs only when the lookup returned a record.
                vConciliacaoEstoqueTanquesBO._excluir()

            End If

            ' This is the same cleanup-and-return rule as the other twelve handlers.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            vResultado = True

        Catch ex As Exception
            ' The error event names the ConciliacaoEstoqueTanques table.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ConciliacaoEstoqueTanques", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            vResultado = False

        End Try

        Return vResultado
    End Function

End Class
