' Holds the local-delete steps of AtualizacaoBP's synchronization. Each function takes one
' synchronization entry and splits its DsChave on semicolons into the positional key fields of one
' table. It looks the record up in the local database through that table's BP and, if the record
' is found, deletes it with IcSincronizando set. Whether or not a record was found, the entry's
' IdSincronizacao is then passed to _excluirSincronizacaoServidor. The shared class state
' LocalBDados and usuarioVO builds every BP and BO here, and any exception becomes an Andamento
' error event, a text-log entry and a False result.
#Region "Imports"

Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.DFe.Helpers
Imports Newtonsoft.Json
Imports BriviLio.Valor.DFe

#End Region

Partial Public Class AtualizacaoBP

#Region "Delegate"

#End Region

#Region "BPs de exclusão"

	''' <summary>
	''' Deletes the local card-sale record whose DsChave is "IdEmpresa;IdVendaCartao". It returns
	''' True once _excluirSincronizacaoServidor returns, even when nothing was found locally, and
	''' False on any exception. QtTotalDeRegistro and QtRegistroProcessado are only used to fill the
	''' progress event on failure.
	''' </summary>
	Private Function _excluirVendaCartaoLocal(SincronizacaoBO As SincronizacaoBO, _
		QtTotalDeRegistro As Integer, _
		QtRegistroProcessado As Integer) As Boolean
		Try
			Dim VendaCartaoBPLocal As New VendaCartaoBP(LocalBDados, usuarioVO)
			' This BO is overwritten by the result of _obter below, so only the BP lookup decides
			' which record is deleted.
			Dim VendaCartaoBOLocal As New VendaCartaoBO(LocalBDados)

			' Split keeps empty pieces and does no trimming. "7;" gives {"7", ""}, so
			' IdVendaCartao is an empty string. "7" alone gives a single element, so chaves(1)
			' throws IndexOutOfRangeException and the Catch returns False. Extra pieces, as in
			' "7;15;9", are ignored.
			Dim chaves As String() = SincronizacaoBO.DsChave.Split(";"c)
			Dim IdEmpresa As String = chaves(0)
			Dim IdVendaCartao As String = chaves(1)

			' DirectCast throws InvalidCastException if _obter returns an object of another type.
			' Nothing passes through the cast and skips the delete.
			VendaCartaoBOLocal = DirectCast(VendaCartaoBPLocal._obter(IdEmpresa, _
				IdVendaCartao), VendaCartaoBO)

			If VendaCartaoBOLocal IsNot Nothing Then
				' Binds the found object to LocalBDados, so the reload and the delete that follow
				' act on the local database.
				VendaCartaoBOLocal.DefinirBDados(LocalBDados)
				VendaCartaoBOLocal._consultar()

				' The flag is set after the reload and just before _excluir, so the delete sees
				' the record marked as part of synchronization.
				VendaCartaoBOLocal.IcSincronizando = True
				VendaCartaoBOLocal._excluir()
			End If

			' _excluirSincronizacaoServidor
			_excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

			' Only reached after _excluirSincronizacaoServidor returns. If that call throws, the
			' local delete has already run but the function still returns False.
			Return True

		Catch ex As Exception
			' Reports the failure with the caller's processed and total counts, then writes the
			' exception to the text log. An exception thrown by an Andamento handler or by the log
			' writer is not caught here and leaves the function.
			RaiseEvent Andamento(QtRegistroProcessado, _
				"Exclusão Local da Tabela VendaCartao", _
				ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

			Return False
		End Try
	End Function

	''' <summary>
	''' Uses a single-field key, IdVeiculoTransportador. An empty DsChave splits into one empty
	''' element, so the lookup runs with "" instead of throwing.
	''' </summary>
	Private Function _excluirVeiculoTransportadorLocal(SincronizacaoBO As SincronizacaoBO, _
		QtTotalDeRegistro As Integer, _
		QtRegistroProcessado As Integer) As Boolean
		Try
			Dim VeiculoTransportadorBPLocal As New VeiculoTransportadorBP(LocalBDados, usuarioVO)
			Dim VeiculoTransportadorBOLocal As New VeiculoTransportadorBO(LocalBDados)

			Dim chaves As String() = SincronizacaoBO.DsChave.Split(";"c)
			Dim IdVeiculoTransportador As String = chaves(0)

			' The id is passed as text exactly as it appears in DsChave, surrounding spaces
			' included.
			VeiculoTransportadorBOLocal = DirectCast(VeiculoTransportadorBPLocal._obter(IdVeiculoTransportador), _
				VeiculoTransportadorBO)

			If VeiculoTransportadorBOLocal IsNot Nothing Then
				VeiculoTransportadorBOLocal.DefinirBDados(LocalBDados)
				VeiculoTransportadorBOLocal._consultar()

				VeiculoTransportadorBOLocal.IcSincronizando = True
				VeiculoTransportadorBOLocal._excluir()
			End If

			' _excluirSincronizacaoServidor
			_excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

			Return True

		Catch ex As Exception
			RaiseEvent Andamento(QtRegistroProcessado, _
				"Exclusão Local da Tabela VeiculoTransportador", _
				ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

			Return False
		End Try
	End Function

	''' <summary>
	''' Deletes a local vehicle keyed by "IdVeiculo;PlacaVeiculo". For example, "12;X" looks up
	''' vehicle "12" with plate "X". A key with no semicolon throws when chaves(1) is read, which
	''' returns False before anything is deleted.
	''' </summary>
	Private Function _excluirVeiculoLocal(SincronizacaoBO As SincronizacaoBO, _
		QtTotalDeRegistro As Integer, _
		QtRegistroProcessado As Integer) As Boolean
		Try
			Dim VeiculoBPLocal As New VeiculoBP(LocalBDados, usuarioVO)
			Dim VeiculoBOLocal As New VeiculoBO(LocalBDados)

			Dim chaves As String() = SincronizacaoBO.DsChave.Split(";"c)
			Dim IdVeiculo As String = chaves(0)
			Dim PlacaVeiculo As String = chaves(1)

			VeiculoBOLocal = DirectCast(VeiculoBPLocal._obter(IdVeiculo, _
				PlacaVeiculo), VeiculoBO)

			' A missing vehicle is not an error: the delete is skipped and the server-side call
			' still runs.
			If VeiculoBOLocal IsNot Nothing Then
				VeiculoBOLocal.DefinirBDados(LocalBDados)
				VeiculoBOLocal._consultar()

				VeiculoBOLocal.IcSincronizando = True
				VeiculoBOLocal._excluir()
			End If

			' _excluirSincronizacaoServidor
			_excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

			Return True

		Catch ex As Exception
			RaiseEvent Andamento(QtRegistroProcessado, _
				"Exclusão Local da Tabela Veiculo", _
				ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

			Return False
		End Try
	End Function

	''' <summary>
	''' Deletes a local voucher keyed by "IdEmpresa;IdVale". The parsing, the lookup and the failure
	''' handling are the same as for VendaCartao.
	''' </summary>
	Private Function _excluirValeLocal(SincronizacaoBO As SincronizacaoBO, _
		QtTotalDeRegistro As Integer, _
		QtRegistroProcessado As Integer) As Boolean
		Try
			Dim ValeBPLocal As New ValeBP(LocalBDados, usuarioVO)
			Dim ValeBOLocal As New ValeBO(LocalBDados)

			Dim chaves As String() = SincronizacaoBO.DsChave.Split(";"c)
			Dim IdEmpresa As String = chaves(0)
			Dim IdVale As String = chaves(1)

			ValeBOLocal = DirectCast(ValeBPLocal._obter(IdEmpresa, _
				IdVale), ValeBO)

			If ValeBOLocal IsNot Nothing Then
				ValeBOLocal.DefinirBDados(LocalBDados)
				ValeBOLocal._consultar()

				ValeBOLocal.IcSincronizando = True
				ValeBOLocal._excluir()
			End If

			' _excluirSincronizacaoServidor
			_excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

			Return True

		Catch ex As Exception
			RaiseEvent Andamento(QtRegistroProcessado, _
				"Exclusão Local da Tabela Vale", _
				ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

			Return False
		End Try
	End Function

	''' <summary>
	''' Deletes a local per-computer user record with a three-part key,
	''' "IdEmpresa;IdUsuario;IdComputador". "1;5" has only two pieces, so chaves(2) throws and
	''' nothing is deleted.
	''' </summary>
	Private Function _excluirUsuarioClienteLocal(SincronizacaoBO As SincronizacaoBO, _
		QtTotalDeRegistro As Integer, _
		QtRegistroProcessado As Integer) As Boolean
		Try
			Dim UsuarioClienteBPLocal As New UsuarioClienteBP(LocalBDados, usuarioVO)
			Dim UsuarioClienteBOLocal As New UsuarioClienteBO(LocalBDados)

			Dim chaves As String() = SincronizacaoBO.DsChave.Split(";"c)
			Dim IdEmpresa As String = chaves(0)
			Dim IdUsuario As String = chaves(1)
			Dim IdComputador As String = chaves(2)

			' The record is identified by all three pieces together, so the same user on another
			' computer is not matched.
			UsuarioClienteBOLocal = DirectCast(UsuarioClienteBPLocal._obter(IdEmpresa, _
				IdUsuario, _
				IdComputador), UsuarioClienteBO)

			If UsuarioClienteBOLocal IsNot Nothing Then
				UsuarioClienteBOLocal.DefinirBDados(LocalBDados)
				UsuarioClienteBOLocal._consultar()

				UsuarioClienteBOLocal.IcSincronizando = True
				UsuarioClienteBOLocal._excluir()
			End If

			' _excluirSincronizacaoServidor
			_excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

			Return True

		Catch ex As Exception
			RaiseEvent Andamento(QtRegistroProcessado, _
				"Exclusão Local da Tabela UsuarioCliente", _
				ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

			Return False
		End Try
	End Function

	''' <summary>
	''' Deletes a local user keyed by "IdEmpresa;IdUsuario". Unlike UsuarioCliente, no computer id
	''' is read, so any third piece in DsChave is ignored.
	''' </summary>
	Private Function _excluirUsuarioLocal(SincronizacaoBO As SincronizacaoBO, _
		QtTotalDeRegistro As Integer, _
		QtRegistroProcessado As Integer) As Boolean
		Try
			Dim UsuarioBPLocal As New UsuarioBP(LocalBDados, usuarioVO)
			Dim UsuarioBOLocal As New UsuarioBO(LocalBDados)

			Dim chaves As String() = SincronizacaoBO.DsChave.Split(";"c)
			Dim IdEmpresa As String = chaves(0)
			Dim IdUsuario As String = chaves(1)

			UsuarioBOLocal = DirectCast(UsuarioBPLocal._obter(IdEmpresa, _
				IdUsuario), UsuarioBO)

			If UsuarioBOLocal IsNot Nothing Then
				UsuarioBOLocal.DefinirBDados(LocalBDados)
				UsuarioBOLocal._consultar()

				UsuarioBOLocal.IcSincronizando = True
				UsuarioBOLocal._excluir()
			End If

			' _excluirSincronizacaoServidor
			_excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

			Return True

		Catch ex As Exception
			RaiseEvent Andamento(QtRegistroProcessado, _
				"Exclusão Local da Tabela Usuario", _
				ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

			Return False
		End Try
	End Function

	''' <summary>
	''' Deletes a local unit keyed only by its SiglaUnidade.
	''' </summary>
	Private Function _excluirUnidadeLocal(SincronizacaoBO As SincronizacaoBO, _
		QtTotalDeRegistro As Integer, _
		QtRegistroProcessado As Integer) As Boolean
		Try
			Dim UnidadeBPLocal As New UnidadeBP(LocalBDados, usuarioVO)
			Dim UnidadeBOLocal As New UnidadeBO(LocalBDados)

			Dim chaves As String() = SincronizacaoBO.DsChave.Split(";"c)
			Dim SiglaUnidade As String = chaves(0)

			' There is no DirectCast here, so the declared return type of _obter is assigned
			' straight to UnidadeBOLocal.
			UnidadeBOLocal = UnidadeBPLocal._obter(SiglaUnidade)

			If UnidadeBOLocal IsNot Nothing Then
				UnidadeBOLocal.DefinirBDados(LocalBDados)
				UnidadeBOLocal._consultar()

				UnidadeBOLocal.IcSincronizando = True
				UnidadeBOLocal._excluir()
			End If

			' _excluirSincronizacaoServidor
			_excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

			Return True

		Catch ex As Exception
			RaiseEvent Andamento(QtRegistroProcessado, _
				"Exclusão Local da Tabela Unidade", _
				ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

			Return False
		End Try
	End Function

	''' <summary>
	''' Deletes a local UF keyed only by IdUF. Because there is one key field, malformed keys never
	''' fail on indexing and only reach the lookup.
	''' </summary>
	Private Function _excluirUFLocal(SincronizacaoBO As SincronizacaoBO, _
		QtTotalDeRegistro As Integer, _
		QtRegistroProcessado As Integer) As Boolean
		Try
			Dim UFBPLocal As New UFBP(LocalBDados, usuarioVO)
			Dim UFBOLocal As New UFBO(LocalBDados)

			Dim chaves As String() = SincronizacaoBO.DsChave.Split(";"c)
			Dim IdUF As String = chaves(0)

			UFBOLocal = DirectCast(UFBPLocal._obter(IdUF), _
				UFBO)

			If UFBOLocal IsNot Nothing Then
				UFBOLocal.DefinirBDados(LocalBDados)
				UFBOLocal._consultar()

				UFBOLocal.IcSincronizando = True
				UFBOLocal._excluir()
			End If

			' _excluirSincronizacaoServidor
			_excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

			Return True

		Catch ex As Exception
			RaiseEvent Andamento(QtRegistroProcessado, _
				"Exclusão Local da Tabela UF", _
				ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

			Return False
		End Try
	End Function

	''' <summary>
	''' Deletes a local cheque-exchange record keyed by "IdEmpresa;IdTrocaDeCheque". It returns True
	''' when the record is absent, so repeating the same entry gives the same result.
	''' </summary>
	Private Function _excluirTrocaDeChequeLocal(SincronizacaoBO As SincronizacaoBO, _
		QtTotalDeRegistro As Integer, _
		QtRegistroProcessado As Integer) As Boolean
		Try
			Dim TrocaDeChequeBPLocal As New TrocaDeChequeBP(LocalBDados, usuarioVO)
			Dim TrocaDeChequeBOLocal As New TrocaDeChequeBO(LocalBDados)

			Dim chaves As String() = SincronizacaoBO.DsChave.Split(";"c)
			Dim IdEmpresa As String = chaves(0)
			Dim IdTrocaDeCheque As String = chaves(1)

			TrocaDeChequeBOLocal = DirectCast(TrocaDeChequeBPLocal._obter(IdEmpresa, _
				IdTrocaDeCheque), TrocaDeChequeBO)

			If TrocaDeChequeBOLocal IsNot Nothing Then
				TrocaDeChequeBOLocal.DefinirBDados(LocalBDados)
				TrocaDeChequeBOLocal._consultar()

				TrocaDeChequeBOLocal.IcSincronizando = True
				TrocaDeChequeBOLocal._excluir()
			End If

			' _excluirSincronizacaoServidor
			_excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

			Return True

		Catch ex As Exception
			RaiseEvent Andamento(QtRegistroProcessado, _
				"Exclusão Local da Tabela TrocaDeCheque", _
				ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

			Return False
		End Try
	End Function

	''' <summary>
	''' Deletes a local tax/expense line with a five-part key. "1;20;3;T;10.50" gives IdEmpresa "1",
	''' IdMovimentoContas "20", IdMovimentoContasItens "3", DsTipo "T" and VlTributosDespesa
	''' "10.50". Any key with fewer than five pieces throws and returns False.
	''' </summary>
	Private Function _excluirTributosDespesaLocal(SincronizacaoBO As SincronizacaoBO, _
		QtTotalDeRegistro As Integer, _
		QtRegistroProcessado As Integer) As Boolean
		Try
			Dim TributosDespesaBPLocal As New TributosDespesaBP(LocalBDados, usuarioVO)
			Dim TributosDespesaBOLocal As New TributosDespesaBO(LocalBDados)

			Dim chaves As String() = SincronizacaoBO.DsChave.Split(";"c)
			Dim IdEmpresa As String = chaves(0)
			Dim IdMovimentoContas As String = chaves(1)
			Dim IdMovimentoContasItens As String = chaves(2)
			Dim DsTipo As String = chaves(3)
			' The amount stays text and is handed to _obter unparsed, so it must match the form
			' _obter compares against.
			Dim VlTributosDespesa As String = chaves(4)

			TributosDespesaBOLocal = DirectCast(TributosDespesaBPLocal._obter(IdEmpresa, _
				IdMovimentoContas, _
				IdMovimentoContasItens, _
				DsTipo, _
				VlTributosDespesa), TributosDespesaBO)

			If TributosDespesaBOLocal IsNot Nothing Then
				TributosDespesaBOLocal.DefinirBDados(LocalBDados)
				TributosDespesaBOLocal._consultar()

				TributosDespesaBOLocal.IcSincronizando = True
				TributosDespesaBOLocal._excluir()
			End If

			' _excluirSincronizacaoServidor
			_excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

			Return True

		Catch ex As Exception
			RaiseEvent Andamento(QtRegistroProcessado, _
				"Exclusão Local da Tabela TributosDespesa", _
				ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

			Return False
		End Try
	End Function

	''' <summary>
	''' Deletes a local carrier keyed by IdTransportador alone. Carrier vehicles are handled
	''' separately by _excluirVeiculoTransportadorLocal and are not touched here.
	''' </summary>
	Private Function _excluirTransportadorLocal(SincronizacaoBO As SincronizacaoBO, _
		QtTotalDeRegistro As Integer, _
		QtRegistroProcessado As Integer) As Boolean
		Try
			Dim TransportadorBPLocal As New TransportadorBP(LocalBDados, usuarioVO)
			Dim TransportadorBOLocal As New TransportadorBO(LocalBDados)

			Dim chaves As String() = SincronizacaoBO.DsChave.Split(";"c)
			Dim IdTransportador As String = chaves(0)

			TransportadorBOLocal = DirectCast(TransportadorBPLocal._obter(IdTransportador), _
				TransportadorBO)

			If TransportadorBOLocal IsNot Nothing Then
				TransportadorBOLocal.DefinirBDados(LocalBDados)
				TransportadorBOLocal._consultar()

				TransportadorBOLocal.IcSincronizando = True
				TransportadorBOLocal._excluir()
			End If

			' _excluirSincronizacaoServidor
			_excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

			Return True

		Catch ex As Exception
			RaiseEvent Andamento(QtRegistroProcessado, _
				"Exclusão Local da Tabela Transportador", _
				ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

			Return False
		End Try
	End Function

	''' <summary>
	''' Deletes a local bank transfer keyed by "IdEmpresa;IdTransferencia".
	''' </summary>
	Private Function _excluirTransferenciaBancoLocal(SincronizacaoBO As SincronizacaoBO, _
		QtTotalDeRegistro As Integer, _
		QtRegistroProcessado As Integer) As Boolean
		Try
			Dim TransferenciaBancoBPLocal As New TransferenciaBancoBP(LocalBDados, usuarioVO)
			Dim TransferenciaBancoBOLocal As New TransferenciaBancoBO(LocalBDados)

			Dim chaves As String() = SincronizacaoBO.DsChave.Split(";"c)
			Dim IdEmpresa As String = chaves(0)
			Dim IdTransferencia As String = chaves(1)

			' Both pieces go to _obter as strings. The cast to TransferenciaBancoBO fails inside
			' the Try, so a wrong type yields False.
			TransferenciaBancoBOLocal = DirectCast(TransferenciaBancoBPLocal._obter(IdEmpresa, _
				IdTransferencia), TransferenciaBancoBO)

			If TransferenciaBancoBOLocal IsNot Nothing Then
				TransferenciaBancoBOLocal.DefinirBDados(LocalBDados)
				TransferenciaBancoBOLocal._consultar()

				TransferenciaBancoBOLocal.IcSincronizando = True
				TransferenciaBancoBOLocal._excluir()
			End If

			' _excluirSincronizacaoServidor
			_excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

			Return True

		Catch ex As Exception
			RaiseEvent Andamento(QtRegistroProcessado, _
				"Exclusão Local da Tabela TransferenciaBanco", _
				ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

			Return False
		End Try
	End Function

	''' <summary>
	''' Deletes a local warehouse transfer keyed by "IdEmpresa;IdTransferenciaAlmoxarifado". It
	''' follows the same find, rebind, reload, flag and delete order as the other steps here.
	''' </summary>
	Private Function _excluirTransferenciaAlmoxarifadoLocal(SincronizacaoBO As SincronizacaoBO, _
		QtTotalDeRegistro As Integer, _
		QtRegistroProcessado As Integer) As Boolean
		Try
			Dim TransferenciaAlmoxarifadoBPLocal As New TransferenciaAlmoxarifadoBP(LocalBDados, usuarioVO)
			Dim TransferenciaAlmoxarifadoBOLocal As New TransferenciaAlmoxarifadoBO(LocalBDados)

			Dim chaves As String() = SincronizacaoBO.DsChave.Split(";"c)
			Dim IdEmpresa As String = chaves(0)
			Dim IdTransferenciaAlmoxarifado As String = chaves(1)

			TransferenciaAlmoxarifadoBOLocal = DirectCast(TransferenciaAlmoxarifadoBPLocal._obter(IdEmpresa, _
				IdTransferenciaAlmoxarifado), TransferenciaAlmoxarifadoBO)

			If TransferenciaAlmoxarifadoBOLocal IsNot Nothing Then
				' Rebinding precedes _consultar, so the reload reads the local copy that _excluir
				' will remove.
				TransferenciaAlmoxarifadoBOLocal.DefinirBDados(LocalBDados)
				TransferenciaAlmoxarifadoBOLocal._consultar()

				TransferenciaAlmoxarifadoBOLocal.IcSincronizando = True
				TransferenciaAlmoxarifadoBOLocal._excluir()
			End If

			' _excluirSincronizacaoServidor
			_excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

			Return True

		Catch ex As Exception
			RaiseEvent Andamento(QtRegistroProcessado, _
				"Exclusão Local da Tabela TransferenciaAlmoxarifado", _
				ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

			Return False
		End Try
	End Function

	''' <summary>
	''' Deletes a local TEF transaction keyed by "IdEmpresa;IdTransacaoTEF".
	''' </summary>
	Private Function _excluirTransacaoTEFLocal(SincronizacaoBO As SincronizacaoBO, _
		QtTotalDeRegistro As Integer, _
		QtRegistroProcessado As Integer) As Boolean
		Try
			Dim TransacaoTEFBPLocal As New TransacaoTEFBP(LocalBDados, usuarioVO)
			Dim TransacaoTEFBOLocal As New TransacaoTEFBO(LocalBDados)

			Dim chaves As String() = SincronizacaoBO.DsChave.Split(";"c)
			Dim IdEmpresa As String = chaves(0)
			Dim IdTransacaoTEF As String = chaves(1)

			TransacaoTEFBOLocal = DirectCast(TransacaoTEFBPLocal._obter(IdEmpresa, _
				IdTransacaoTEF), TransacaoTEFBO)

			' When _obter finds nothing, only the server-side call runs and the function returns
			' True.
			If TransacaoTEFBOLocal IsNot Nothing Then
				TransacaoTEFBOLocal.DefinirBDados(LocalBDados)
				TransacaoTEFBOLocal._consultar()

				TransacaoTEFBOLocal.IcSincronizando = True
				TransacaoTEFBOLocal._excluir()
			End If

			' _excluirSincronizacaoServidor
			_excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

			Return True

		Catch ex As Exception
			RaiseEvent Andamento(QtRegistroProcessado, _
				"Exclusão Local da Tabela TransacaoTEF", _
				ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

			Return False
		End Try
	End Function

	''' <summary>
	''' Deletes a local sale type keyed by "IdEmpresa;IdTipoVenda". As with every step here, success
	''' means no exception was thrown, not that a row existed locally.
	''' </summary>
	Private Function _excluirTipoVendaLocal(SincronizacaoBO As SincronizacaoBO, _
		QtTotalDeRegistro As Integer, _
		QtRegistroProcessado As Integer) As Boolean
		Try
			Dim TipoVendaBPLocal As New TipoVendaBP(LocalBDados, usuarioVO)
			Dim TipoVendaBOLocal As New TipoVendaBO(LocalBDados)

			Dim chaves As String() = SincronizacaoBO.DsChave.Split(";"c)
			Dim IdEmpresa As String = chaves(0)
			Dim IdTipoVenda As String = chaves(1)

			TipoVendaBOLocal = DirectCast(TipoVendaBPLocal._obter(IdEmpresa, _
				IdTipoVenda), TipoVendaBO)

			If TipoVendaBOLocal IsNot Nothing Then
				TipoVendaBOLocal.DefinirBDados(LocalBDados)
				TipoVendaBOLocal._consultar()

				TipoVendaBOLocal.IcSincronizando = True
				TipoVendaBOLocal._excluir()
			End If

			' _excluirSincronizacaoServidor
			_excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

			Return True

		Catch ex As Exception
			' The table name in the message is the only part of the event that tells which step
			' failed.
			RaiseEvent Andamento(QtRegistroProcessado, _
				"Exclusão Local da Tabela TipoVenda", _
				ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

			Return False
		End Try
	End Function

#End Region

End Class
