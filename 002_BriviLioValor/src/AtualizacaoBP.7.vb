' Copies single records from the server database into the local database, one pending
' synchronization entry at a time, for eleven tables. Each receiver method splits the entry's
' semicolon-separated DsChave into key parts and loads the record through a BP bound to
' ServidorBDados. It then rebinds the loaded BO to LocalBDados with IcSincronizando set and saves
' it, and only after that deletes the entry on the server. On failure each method raises Andamento
' with AndamentoProcessamento.Erro and logs to text. Two connection-loss messages are rethrown to
' the caller; any other failure returns False and leaves the server entry in place.
Imports System
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Security.Cryptography
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports Microsoft.VisualBasic

Partial Public Class AtualizacaoBP

#Region "Regras Negócio"
       ''' <summary>
       ''' Receives one ConciliadoraCartao record; DsChave holds a single key part, the conciliadora
       ''' id. Returns True once the entry is processed, including when the server has no matching
       ''' record. QtTotalDeRegistro and QtRegistroProcessado are used only to fill the Andamento
       ''' event on error.
       ''' </summary>
       Private Function _receberConciliadoraCartao(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Int32, ByVal QtRegistroProcessado As Int32) As Boolean
           Dim ConciliadoraCartaoBO As ConciliadoraCartaoBO = Nothing
           Try
               Dim ConciliadoraCartaoBPServidor As New ConciliadoraCartaoBP(Me.ServidorBDados, Me.usuarioVO)
               Dim ConciliadoraCartaoBPLocal As New ConciliadoraCartaoBP(Me.LocalBDados, Me.usuarioVO)
               ConciliadoraCartaoBO = New ConciliadoraCartaoBO(Me.LocalBDados)
               ' Split on ';' with no count limit, so for DsChave "7" Chaves(0) is "7". An empty
               ' DsChave gives one empty element, so "" is passed on as the id. A Nothing DsChave
               ' throws here and ends in the Catch below.
               Dim Chaves As String() = SincronizacaoBO.DsChave.Split(";")
               Dim IdConciliadora As String = Chaves(0)
               ' The BO built with LocalBDados on the line above is replaced by the object
               ' returned from the server-side BP. From here on the variable holds server data, or
               ' Nothing.
               ConciliadoraCartaoBO = ConciliadoraCartaoBPServidor._obter(IdConciliadora)
               If (Not ConciliadoraCartaoBO Is Nothing) Then
                   ' The flag is set before the rebind and the save, so _salvar runs with
                   ' IcSincronizando on for this copied record.
                   ConciliadoraCartaoBO.IcSincronizando = True
                   ' The object was loaded through the server BP; pointing it at LocalBDados makes
                   ' the following _salvar write to the local database.
                   ConciliadoraCartaoBO.DefinirBDados(Me.LocalBDados)
                   ConciliadoraCartaoBO._salvar()
               End If
               ' Deletion comes after the local save. If _obter or _salvar throws, control jumps
               ' to the Catch and the server entry is not deleted. It is still deleted when the
               ' record was Nothing, because the If block is simply skipped.
               _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
               Return True
           Catch ex As Exception
               ' Reports the failure with the processed count, a table-specific description, the
               ' exception text and the total. This lets a listener place the error within the
               ' overall run.
               RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ConciliadoraCartao", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
               LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
               ' Matches the Portuguese text of a closed-connection message by substring. When it
               ' is found the exception goes up to the caller instead of becoming a False result.
               If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) Then
                   Throw ex
               ElseIf (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                   Throw ex
               Else
                   ' Any other error, such as a bad key, a missing key part or a save failure, is
                   ' reported and logged only. The caller sees False and the server entry remains.
                   Return False
               End If
           End Try
       End Function
       ''' <summary>
       ''' Receives one CondicaoDeUsoCorrecaoCte record keyed by an id and a version number. The
       ''' same fetch, rebind, save and delete sequence is used, with the same error contract as the
       ''' other receivers.
       ''' </summary>
       Private Function _receberCondicaoDeUsoCorrecaoCte(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Int32, ByVal QtRegistroProcessado As Int32) As Boolean
           Dim CondicaoDeUsoCorrecaoCteBO As CondicaoDeUsoCorrecaoCteBO = Nothing
           Try
               Dim CondicaoDeUsoCorrecaoCteBPServidor As New CondicaoDeUsoCorrecaoCteBP(Me.ServidorBDados, Me.usuarioVO)
               Dim CondicaoDeUsoCorrecaoCteBPLocal As New CondicaoDeUsoCorrecaoCteBP(Me.LocalBDados, Me.usuarioVO)
               CondicaoDeUsoCorrecaoCteBO = New CondicaoDeUsoCorrecaoCteBO(Me.LocalBDados)
               ' Expects two parts: DsChave "3;2" gives id "3" and nrVersao "2". With only "3",
               ' reading Chaves(1) throws IndexOutOfRangeException, which falls into the generic
               ' branch and returns False.
               Dim Chaves As String() = SincronizacaoBO.DsChave.Split(";")
               Dim id As String = Chaves(0)
               Dim nrVersao As String = Chaves(1)
               ' Both key parts are passed to the server BP as strings, unchanged from the split.
               CondicaoDeUsoCorrecaoCteBO = CondicaoDeUsoCorrecaoCteBPServidor._obter(id, nrVersao)
               If (Not CondicaoDeUsoCorrecaoCteBO Is Nothing) Then
                   CondicaoDeUsoCorrecaoCteBO.IcSincronizando = True
                   CondicaoDeUsoCorrecaoCteBO.DefinirBDados(Me.LocalBDados)
                   CondicaoDeUsoCorrecaoCteBO._salvar()
               End If
               ' Reached after a successful save or when no server record matched the key.
               _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
               Return True
           Catch ex As Exception
               RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela CondicaoDeUsoCorrecaoCte", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
               LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
               ' Rethrows only on the two connection-loss texts; other exceptions end in a False
               ' result.
               If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) Then
                   Throw ex
               ElseIf (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                   Throw ex
               Else
                   Return False
               End If
           End Try
       End Function
       ''' <summary>
       ''' Receives one ConferenciaDeColetaDeSangria record identified by company and conference id.
       ''' </summary>
       Private Function _receberConferenciaDeColetaDeSangria(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Int32, ByVal QtRegistroProcessado As Int32) As Boolean
           Dim ConferenciaDeColetaDeSangriaBO As ConferenciaDeColetaDeSangriaBO = Nothing
           Try
               Dim ConferenciaDeColetaDeSangriaBPServidor As New ConferenciaDeColetaDeSangriaBP(Me.ServidorBDados, Me.usuarioVO)
               Dim ConferenciaDeColetaDeSangriaBPLocal As New ConferenciaDeColetaDeSangriaBP(Me.LocalBDados, Me.usuarioVO)
               ConferenciaDeColetaDeSangriaBO = New ConferenciaDeColetaDeSangriaBO(Me.LocalBDados)
               ' DsChave "1;40" yields IdEmpresa "1" and IdConferenciaDeColetaDeSangria "40".
               ' Extra trailing parts, as in "1;40;9", are ignored.
               Dim Chaves As String() = SincronizacaoBO.DsChave.Split(";")
               Dim IdEmpresa As String = Chaves(0)
               Dim IdConferenciaDeColetaDeSangria As String = Chaves(1)
               ' Lookup runs against the server database, so a failure here also skips the
               ' deletion of the entry.
               ConferenciaDeColetaDeSangriaBO = ConferenciaDeColetaDeSangriaBPServidor._obter(IdEmpresa, IdConferenciaDeColetaDeSangria)
               If (Not ConferenciaDeColetaDeSangriaBO Is Nothing) Then
                   ConferenciaDeColetaDeSangriaBO.IcSincronizando = True
                   ConferenciaDeColetaDeSangriaBO.DefinirBDados(Me.LocalBDados)
                   ConferenciaDeColetaDeSangriaBO._salvar()
               End If
               ' The server entry is removed only after the local copy has been written.
               _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
               Return True
           Catch ex As Exception
               RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ConferenciaDeColetaDeSangria", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
               LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
               If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) Then
                   Throw ex
               ElseIf (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                   Throw ex
               Else
                   Return False
               End If
           End Try
       End Function
       ''' <summary>
       ''' Receives one ConPag record identified by company and ConPag id, with the same flow and
       ''' error handling as the receivers above.
       ''' </summary>
       Private Function _receberConPag(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Int32, ByVal QtRegistroProcessado As Int32) As Boolean
           Dim ConPagBO As ConPagBO = Nothing
           Try
               Dim ConPagBPServidor As New ConPagBP(Me.ServidorBDados, Me.usuarioVO)
               Dim ConPagBPLocal As New ConPagBP(Me.LocalBDados, Me.usuarioVO)
               ConPagBO = New ConPagBO(Me.LocalBDados)
               ' DsChave "2;15" yields IdEmpresa "2" and IdConPag "15"; fewer than two parts makes
               ' the method return False.
               Dim Chaves As String() = SincronizacaoBO.DsChave.Split(";")
               Dim IdEmpresa As String = Chaves(0)
               Dim IdConPag As String = Chaves(1)
               ConPagBO = ConPagBPServidor._obter(IdEmpresa, IdConPag)
               If (Not ConPagBO Is Nothing) Then
                   ConPagBO.IcSincronizando = True
                   ' Rebinding to LocalBDados is what directs the following save to the local
                   ' database rather than the server it came from.
                   ConPagBO.DefinirBDados(Me.LocalBDados)
                   ConPagBO._salvar()
               End If
               ' Not reached when the local save throws, so the entry stays pending on the server.
               _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
               Return True
           Catch ex As Exception
               RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ConPag", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
               LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
               If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) Then
                   Throw ex
               ElseIf (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                   Throw ex
               Else
                   Return False
               End If
           End Try
       End Function
       ''' <summary>
       ''' Receives one ConsultaCheque record keyed by company, bank, agency and account, the widest
       ''' key besides the nota entrada receiver.
       ''' </summary>
       Private Function _receberConsultaCheque(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Int32, ByVal QtRegistroProcessado As Int32) As Boolean
           Dim ConsultaChequeBO As ConsultaChequeBO = Nothing
           Try
               Dim ConsultaChequeBPServidor As New ConsultaChequeBP(Me.ServidorBDados, Me.usuarioVO)
               Dim ConsultaChequeBPLocal As New ConsultaChequeBP(Me.LocalBDados, Me.usuarioVO)
               ConsultaChequeBO = New ConsultaChequeBO(Me.LocalBDados)
               ' Four parts are required: DsChave "1;341;0123;45678" yields IdEmpresa "1", IdBanco
               ' "341", DsAgencia "0123" and DsConta "45678". A part that itself contains ';'
               ' would shift the remaining values.
               Dim Chaves As String() = SincronizacaoBO.DsChave.Split(";")
               Dim IdEmpresa As String = Chaves(0)
               Dim IdBanco As String = Chaves(1)
               Dim DsAgencia As String = Chaves(2)
               Dim DsConta As String = Chaves(3)
               ' All four key parts go to the server BP in the order they appear in DsChave.
               ConsultaChequeBO = ConsultaChequeBPServidor._obter(IdEmpresa, IdBanco, DsAgencia, DsConta)
               If (Not ConsultaChequeBO Is Nothing) Then
                   ConsultaChequeBO.IcSincronizando = True
                   ConsultaChequeBO.DefinirBDados(Me.LocalBDados)
                   ConsultaChequeBO._salvar()
               End If
               ' The entry is deleted whether or not a record was found and saved.
               _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
               Return True
           Catch ex As Exception
               RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ConsultaCheque", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
               LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
               If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) Then
                   Throw ex
               ElseIf (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                   Throw ex
               Else
                   Return False
               End If
           End Try
       End Function
       ''' <summary>
       ''' Receives one ConsumoComandaEletronica record keyed by company, plano de conta and
       ''' consumption id.
       ''' </summary>
       Private Function _receberConsumoComandaEletronica(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Int32, ByVal QtRegistroProcessado As Int32) As Boolean
           Dim ConsumoComandaEletronicaBO As ConsumoComandaEletronicaBO = Nothing
           Try
               Dim ConsumoComandaEletronicaBPServidor As New ConsumoComandaEletronicaBP(Me.ServidorBDados, Me.usuarioVO)
               Dim ConsumoComandaEletronicaBPLocal As New ConsumoComandaEletronicaBP(Me.LocalBDados, Me.usuarioVO)
               ConsumoComandaEletronicaBO = New ConsumoComandaEletronicaBO(Me.LocalBDados)
               ' DsChave "1;8;300" yields IdEmpresa "1", IdPlanoDeConta "8" and
               ' IdConsumoComandaEletronica "300".
               Dim Chaves As String() = SincronizacaoBO.DsChave.Split(";")
               Dim IdEmpresa As String = Chaves(0)
               Dim IdPlanoDeConta As String = Chaves(1)
               Dim IdConsumoComandaEletronica As String = Chaves(2)
               ' A Nothing result skips the local save but still counts as success.
               ConsumoComandaEletronicaBO = ConsumoComandaEletronicaBPServidor._obter(IdEmpresa, IdPlanoDeConta, IdConsumoComandaEletronica)
               If (Not ConsumoComandaEletronicaBO Is Nothing) Then
                   ConsumoComandaEletronicaBO.IcSincronizando = True
                   ConsumoComandaEletronicaBO.DefinirBDados(Me.LocalBDados)
                   ConsumoComandaEletronicaBO._salvar()
               End If
               ' Deletion follows the save, so a record is not dropped from the queue before it
               ' exists locally.
               _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
               Return True
           Catch ex As Exception
               RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ConsumoComandaEletronica", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
               LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
               If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) Then
                   Throw ex
               ElseIf (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                   Throw ex
               Else
                   Return False
               End If
           End Try
       End Function
       ''' <summary>
       ''' Receives one ContaAPagar record identified by company and account id.
       ''' </summary>
       Private Function _receberContaAPagar(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Int32, ByVal QtRegistroProcessado As Int32) As Boolean
           Dim ContaAPagarBO As ContaAPagarBO = Nothing
           Try
               Dim ContaAPagarBPServidor As New ContaAPagarBP(Me.ServidorBDados, Me.usuarioVO)
               Dim ContaAPagarBPLocal As New ContaAPagarBP(Me.LocalBDados, Me.usuarioVO)
               ContaAPagarBO = New ContaAPagarBO(Me.LocalBDados)
               ' DsChave "1;77" yields IdEmpresa "1" and IdContaAPagar "77".
               Dim Chaves As String() = SincronizacaoBO.DsChave.Split(";")
               Dim IdEmpresa As String = Chaves(0)
               Dim IdContaAPagar As String = Chaves(1)
               ContaAPagarBO = ContaAPagarBPServidor._obter(IdEmpresa, IdContaAPagar)
               If (Not ContaAPagarBO Is Nothing) Then
                   ContaAPagarBO.IcSincronizando = True
                   ' The flag has already been set above, so the local save runs with
                   ' IcSincronizando on.
                   ContaAPagarBO.DefinirBDados(Me.LocalBDados)
                   ContaAPagarBO._salvar()
               End If
               ' Skipped whenever any earlier step throws.
               _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
               Return True
           Catch ex As Exception
               RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ContaAPagar", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
               LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
               If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) Then
                   Throw ex
               ElseIf (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                   Throw ex
               Else
                   Return False
               End If
           End Try
       End Function
       ''' <summary>
       ''' Receives one ContaAPagarDeDespesa record keyed by company, expense id and the account id
       ''' within that expense.
       ''' </summary>
       Private Function _receberContaAPagarDeDespesa(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Int32, ByVal QtRegistroProcessado As Int32) As Boolean
           Dim ContaAPagarDeDespesaBO As ContaAPagarDeDespesaBO = Nothing
           Try
               Dim ContaAPagarDeDespesaBPServidor As New ContaAPagarDeDespesaBP(Me.ServidorBDados, Me.usuarioVO)
               Dim ContaAPagarDeDespesaBPLocal As New ContaAPagarDeDespesaBP(Me.LocalBDados, Me.usuarioVO)
               ContaAPagarDeDespesaBO = New ContaAPagarDeDespesaBO(Me.LocalBDados)
               ' DsChave "1;12;3" yields IdEmpresa "1", IdDespesa "12" and IdContaADespesa "3".
               Dim Chaves As String() = SincronizacaoBO.DsChave.Split(";")
               Dim IdEmpresa As String = Chaves(0)
               Dim IdDespesa As String = Chaves(1)
               Dim IdContaADespesa As String = Chaves(2)
               ' The three parts are passed to the server BP in DsChave order.
               ContaAPagarDeDespesaBO = ContaAPagarDeDespesaBPServidor._obter(IdEmpresa, IdDespesa, IdContaADespesa)
               If (Not ContaAPagarDeDespesaBO Is Nothing) Then
                   ContaAPagarDeDespesaBO.IcSincronizando = True
                   ContaAPagarDeDespesaBO.DefinirBDados(Me.LocalBDados)
                   ContaAPagarDeDespesaBO._salvar()
               End If
               ' Reached also when the server returned Nothing for these keys.
               _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
               Return True
           Catch ex As Exception
               RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ContaAPagarDeDespesa", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
               LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
               If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) Then
                   Throw ex
               ElseIf (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                   Throw ex
               Else
                   Return False
               End If
           End Try
       End Function
       ''' <summary>
       ''' Receives one ContaAPagarDeNotaEntrada record. It uses a five-part key: company, supplier,
       ''' document type, series and note number.
       ''' </summary>
       Private Function _receberContaAPagarDeNotaEntrada(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Int32, ByVal QtRegistroProcessado As Int32) As Boolean
           Dim ContaAPagarDeNotaEntradaBO As ContaAPagarDeNotaEntradaBO = Nothing
           Try
               Dim ContaAPagarDeNotaEntradaBPServidor As New ContaAPagarDeNotaEntradaBP(Me.ServidorBDados, Me.usuarioVO)
               Dim ContaAPagarDeNotaEntradaBPLocal As New ContaAPagarDeNotaEntradaBP(Me.LocalBDados, Me.usuarioVO)
               ContaAPagarDeNotaEntradaBO = New ContaAPagarDeNotaEntradaBO(Me.LocalBDados)
               ' DsChave "1;900;55;1;12345" yields IdEmpresa "1", IdFornecedor "900",
               ' IdTipoDocumento "55", DsSerie "1" and NrNota "12345". A four-part key throws when
               ' reading Chaves(4) and returns False.
               Dim Chaves As String() = SincronizacaoBO.DsChave.Split(";")
               Dim IdEmpresa As String = Chaves(0)
               Dim IdFornecedor As String = Chaves(1)
               Dim IdTipoDocumento As String = Chaves(2)
               Dim DsSerie As String = Chaves(3)
               Dim NrNota As String = Chaves(4)
               ' The lookup uses all five parts. An empty part, as in "1;900;;1;12345", is passed
               ' as an empty string.
               ContaAPagarDeNotaEntradaBO = ContaAPagarDeNotaEntradaBPServidor._obter(IdEmpresa, IdFornecedor, IdTipoDocumento, DsSerie, NrNota)
               If (Not ContaAPagarDeNotaEntradaBO Is Nothing) Then
                   ContaAPagarDeNotaEntradaBO.IcSincronizando = True
                   ContaAPagarDeNotaEntradaBO.DefinirBDados(Me.LocalBDados)
                   ContaAPagarDeNotaEntradaBO._salvar()
               End If
               ' The queue entry is removed only after the local save succeeds, or when nothing
               ' was found.
               _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
               Return True
           Catch ex As Exception
               RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ContaAPagarDeNotaEntrada", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
               LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
               If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) Then
                   Throw ex
               ElseIf (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                   Throw ex
               Else
                   Return False
               End If
           End Try
       End Function
       ''' <summary>
       ''' Receives one ContaAReceber record identified by company and receivable id.
       ''' </summary>
       Private Function _receberContaAReceber(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Int32, ByVal QtRegistroProcessado As Int32) As Boolean
           Dim ContaAReceberBO As ContaAReceberBO = Nothing
           Try
               Dim ContaAReceberBPServidor As New ContaAReceberBP(Me.ServidorBDados, Me.usuarioVO)
               Dim ContaAReceberBPLocal As New ContaAReceberBP(Me.LocalBDados, Me.usuarioVO)
               ContaAReceberBO = New ContaAReceberBO(Me.LocalBDados)
               ' DsChave "1;500" yields IdEmpresa "1" and IdContaAReceber "500".
               Dim Chaves As String() = SincronizacaoBO.DsChave.Split(";")
               Dim IdEmpresa As String = Chaves(0)
               Dim IdContaAReceber As String = Chaves(1)
               ContaAReceberBO = ContaAReceberBPServidor._obter(IdEmpresa, IdContaAReceber)
               If (Not ContaAReceberBO Is Nothing) Then
                   ContaAReceberBO.IcSincronizando = True
                   ' Points the server-loaded object at LocalBDados so _salvar writes the local
                   ' copy.
                   ContaAReceberBO.DefinirBDados(Me.LocalBDados)
                   ContaAReceberBO._salvar()
               End If
               ' Skipped on any exception, leaving the entry on the server.
               _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
               Return True
           Catch ex As Exception
               RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ContaAReceber", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
               LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
               If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) Then
                   Throw ex
               ElseIf (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                   Throw ex
               Else
                   Return False
               End If
           End Try
       End Function
       ''' <summary>
       ''' Receives one ContaAReceberDeReceita record keyed by company, receita id and the
       ''' receivable id within it.
       ''' </summary>
       Private Function _receberContaAReceberDeReceita(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Int32, ByVal QtRegistroProcessado As Int32) As Boolean
           Dim ContaAReceberDeReceitaBO As ContaAReceberDeReceitaBO = Nothing
           Try
               Dim ContaAReceberDeReceitaBPServidor As New ContaAReceberDeReceitaBP(Me.ServidorBDados, Me.usuarioVO)
               Dim ContaAReceberDeReceitaBPLocal As New ContaAReceberDeReceitaBP(Me.LocalBDados, Me.usuarioVO)
               ContaAReceberDeReceitaBO = New ContaAReceberDeReceitaBO(Me.LocalBDados)
               ' DsChave "1;6;2" yields IdEmpresa "1", IdReceita "6" and IdContaAReceberDeReceita
               ' "2".
               Dim Chaves As String() = SincronizacaoBO.DsChave.Split(";")
               Dim IdEmpresa As String = Chaves(0)
               Dim IdReceita As String = Chaves(1)
               Dim IdContaAReceberDeReceita As String = Chaves(2)
               ' A lookup that finds nothing still leads to deletion and a True result.
               ContaAReceberDeReceitaBO = ContaAReceberDeReceitaBPServidor._obter(IdEmpresa, IdReceita, IdContaAReceberDeReceita)
               If (Not ContaAReceberDeReceitaBO Is Nothing) Then
                   ContaAReceberDeReceitaBO.IcSincronizando = True
                   ContaAReceberDeReceitaBO.DefinirBDados(Me.LocalBDados)
                   ContaAReceberDeReceitaBO._salvar()
               End If
               ' Runs only after the optional local save completes without throwing.
               _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
               Return True
           Catch ex As Exception
               RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ContaAReceberDeReceita", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
               LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
               ' Connection-loss texts are rethrown so the caller can stop; every other failure
               ' returns False after it is reported and logged.
               If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) Then
                   Throw ex
               ElseIf (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                   Throw ex
               Else
                   Return False
               End If
           End Try
       End Function
#End Region
   End Class
