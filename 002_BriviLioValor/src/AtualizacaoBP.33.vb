' Copies single records from the server database into the local one, one synchronization queue
' entry at a time, for seven tables. Each routine splits the entry's DsChave on semicolons into
' that table's key fields. It reads the record through a BP bound to ServidorBDados, flags it with
' IcSincronizando, rebinds it to LocalBDados and saves it, and only then deletes the queue entry
' on the server. Errors go to the Andamento event and the text log and become a False result,
' except dropped-connection messages, which are rethrown.
Imports System.Data.Common
Imports System.Transactions
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.DFe
Imports FirebirdSql.Data.FirebirdClient

Partial Public Class AtualizacaoBP

#Region "Eventos de Queue de Mensagens"

#End Region

#Region "Scripts Para Add USUARIO"

	''' <summary>
	''' Receives one Usuario record. DsChave holds the user id and then the code, so "5;ADM" gives
	''' id "5" and code "ADM". Returns True once the queue entry is deleted on the server and False
	''' on a handled error.
	''' </summary>
	Private Function _receberUsuario(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer,
	                                 ByVal QtRegistroProcessado As Integer) As Boolean
		Dim UsuarioBPServerOrigem As UsuarioBP
		Dim UsuarioBPLocalDestino As UsuarioBP
		Dim UsuarioBO As UsuarioBO = Nothing

		Try

			UsuarioBPServerOrigem = New UsuarioBP(ServidorBDados, usuarioVO)
			UsuarioBPLocalDestino = New UsuarioBP(LocalBDados, usuarioVO)

			UsuarioBO = New UsuarioBO(LocalBDados)

			' A key with fewer than two fields throws IndexOutOfRangeException on the next lines.
			' The Catch below turns that into a logged False result, and the queue entry stays on
			' the server.
			Dim arrayDeChaves() As String = SincronizacaoBO.DsChave.Split(";"c)
			Dim idUsuariovo As String = arrayDeChaves(0)
			Dim CdUsuariovo As String = arrayDeChaves(1)

			' The read goes to the server, and its result replaces the empty BO built just above,
			' so from here UsuarioBO may be Nothing.
			UsuarioBO = UsuarioBPServerOrigem._obter(idUsuariovo, CdUsuariovo)

			' When the server no longer has the record, nothing is saved locally, yet the queue
			' entry is still deleted and True is returned.
			If UsuarioBO IsNot Nothing Then
				UsuarioBO.IcSincronizando = True
				' Rebinding to LocalBDados before _salvar is what sends the write to the local
				' database instead of the connection the record was read through.
				UsuarioBO.DefinirBDados(LocalBDados)
				UsuarioBO._salvar()
			End If

			'Caso tenha passado por todos os métodos anteriores, então faz a exclusão do registro no servidor
			_excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

			' Reached only after both the local save and the server-side delete finished without
			' throwing; a failure in either one skips the delete or this return.
			Return True

		Catch ex As Exception
			' The error is reported at position QtRegistroProcessado of QtTotalDeRegistro with the
			' table name, then written to the text log under "Sincronizacao".
			RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Usuario", ex.Message,
			                     AndamentoProcessamento.Erro, QtTotalDeRegistro)
			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

			'Para tratar os casos que a conexão com o servidor caia
			If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
			    ex.Message.IndexOf(
				    "(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") _
			    <> -1) Then
				' Only these two connection-loss messages propagate to the caller. Matching is an
				' exact, case-sensitive substring test, so any other wording, including another
				' language, ends in Return False.
				Throw ex
			End If

			' Any other error is absorbed here: the queue entry is left on the server and the
			' caller sees False.
			Return False
		End Try
	End Function

#End Region

#Region "Scripts Para Add USUARIOCLIENTE"

	''' <summary>
	''' Receives one UsuarioCliente record, keyed by three fields in the order client-link id, user
	''' id, client code; "12;5;C01" gives "12", "5" and "C01".
	''' </summary>
	Private Function _receberUsuarioCliente(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer,
	                                        ByVal QtRegistroProcessado As Integer) As Boolean
		Dim UsuarioClienteBPServerOrigem As UsuarioClienteBP
		Dim UsuarioClienteBPLocalDestino As UsuarioClienteBP
		Dim UsuarioClienteBO As UsuarioClienteBO = Nothing

		Try

			UsuarioClienteBPServerOrigem = New UsuarioClienteBP(ServidorBDados, usuarioVO)
			UsuarioClienteBPLocalDestino = New UsuarioClienteBP(LocalBDados, usuarioVO)

			UsuarioClienteBO = New UsuarioClienteBO(LocalBDados)

			Dim arrayDeChaves() As String = SincronizacaoBO.DsChave.Split(";"c)
			Dim IdUsuarioCliente As String = arrayDeChaves(0)
			Dim IdUsuariovo As String = arrayDeChaves(1)
			Dim CdUsuarioCliente As String = arrayDeChaves(2)

			' The three fields are passed to _obter in the same order they appear in DsChave.
			UsuarioClienteBO = UsuarioClienteBPServerOrigem._obter(IdUsuarioCliente, IdUsuariovo, CdUsuarioCliente)

			' As with Usuario, nothing is saved when the server returns Nothing, but the queue
			' entry is deleted anyway.
			If UsuarioClienteBO IsNot Nothing Then
				UsuarioClienteBO.IcSincronizando = True
				UsuarioClienteBO.DefinirBDados(LocalBDados)
				UsuarioClienteBO._salvar()
			End If

			'Caso tenha passado por todos os métodos anteriores, então faz a exclusão do registro no servidor
			_excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

			Return True

		Catch ex As Exception
			RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela UsuarioCliente", ex.Message,
			                     AndamentoProcessamento.Erro, QtTotalDeRegistro)
			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

			'Para tratar os casos que a conexão com o servidor caia
			If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
			    ex.Message.IndexOf(
				    "(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") _
			    <> -1) Then
				' Rethrown only for the two dropped-connection messages; other errors return False
				' and keep the queue entry.
				Throw ex
			End If

			Return False
		End Try
	End Function

#End Region

#Region "Scripts Para Add VALE"

	''' <summary>
	''' Receives one Vale record; the key holds the vale id followed by the user id.
	''' </summary>
	Private Function _receberVale(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer,
	                              ByVal QtRegistroProcessado As Integer) As Boolean
		Dim ValeBPServerOrigem As ValeBP
		Dim ValeBPLocalDestino As ValeBP
		Dim ValeBO As ValeBO = Nothing

		Try

			ValeBPServerOrigem = New ValeBP(ServidorBDados, usuarioVO)
			ValeBPLocalDestino = New ValeBP(LocalBDados, usuarioVO)

			ValeBO = New ValeBO(LocalBDados)

			Dim arrayDeChaves() As String = SincronizacaoBO.DsChave.Split(";"c)
			Dim idVale As String = arrayDeChaves(0)
			Dim idUsuariovo As String = arrayDeChaves(1)

			' The arguments follow the key order, vale id first, so "30;5" looks up vale "30" of
			' user "5".
			ValeBO = ValeBPServerOrigem._obter(idVale, idUsuariovo)

			' The record is saved locally only when the server returned it; the queue entry is
			' removed either way.
			If ValeBO IsNot Nothing Then
				ValeBO.IcSincronizando = True
				ValeBO.DefinirBDados(LocalBDados)
				ValeBO._salvar()
			End If

			'Caso tenha passado por todos os métodos anteriores, então faz a exclusão do registro no servidor
			_excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

			Return True

		Catch ex As Exception
			RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Vale", ex.Message,
			                     AndamentoProcessamento.Erro, QtTotalDeRegistro)
			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

			'Para tratar os casos que a conexão com o servidor caia
			If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
			    ex.Message.IndexOf(
				    "(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") _
			    <> -1) Then
				' The connection-loss check is the same as in the routines above, so the same
				' message texts decide between rethrow and False.
				Throw ex
			End If

			Return False
		End Try
	End Function

#End Region

#Region "Scripts Para Add VEICULO"

	''' <summary>
	''' Receives one Veiculo record. Unlike Vale and VendaCartao, the user id comes first in DsChave
	''' and the vehicle id second, so "5;77" gives user "5" and vehicle "77".
	''' </summary>
	Private Function _receberVeiculo(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer,
	                                 ByVal QtRegistroProcessado As Integer) As Boolean
		Dim VeiculoBPServerOrigem As VeiculoBP
		Dim VeiculoBPLocalDestino As VeiculoBP
		Dim VeiculoBO As VeiculoBO = Nothing

		Try

			VeiculoBPServerOrigem = New VeiculoBP(ServidorBDados, usuarioVO)
			VeiculoBPLocalDestino = New VeiculoBP(LocalBDados, usuarioVO)

			VeiculoBO = New VeiculoBO(LocalBDados)

			Dim arrayDeChaves() As String = SincronizacaoBO.DsChave.Split(";"c)
			Dim idUsuariovo As String = arrayDeChaves(0)
			Dim idVeiculo As String = arrayDeChaves(1)

			' The arguments follow the key order, user id before vehicle id.
			VeiculoBO = VeiculoBPServerOrigem._obter(idUsuariovo, idVeiculo)

			If VeiculoBO IsNot Nothing Then
				VeiculoBO.IcSincronizando = True
				VeiculoBO.DefinirBDados(LocalBDados)
				VeiculoBO._salvar()
			End If

			'Caso tenha passado por todos os métodos anteriores, então faz a exclusão do registro no servidor
			_excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

			Return True

		Catch ex As Exception
			RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Veiculo", ex.Message,
			                     AndamentoProcessamento.Erro, QtTotalDeRegistro)
			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

			'Para tratar os casos que a conexão com o servidor caia
			If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
			    ex.Message.IndexOf(
				    "(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") _
			    <> -1) Then
				' Rethrown only for the two dropped-connection messages; anything else returns
				' False below.
				Throw ex
			End If

			Return False
		End Try
	End Function

#End Region

#Region "Scripts Para Add VEICULOTRANSPORTADOR"

	''' <summary>
	''' Receives one VeiculoTransportador record identified by a single key field.
	''' </summary>
	Private Function _receberVeiculoTransportador(ByVal SincronizacaoBO As SincronizacaoBO,
	                                              ByVal QtTotalDeRegistro As Integer,
	                                              ByVal QtRegistroProcessado As Integer) As Boolean
		Dim VeiculoTransportadorBPServerOrigem As VeiculoTransportadorBP
		Dim VeiculoTransportadorBPLocalDestino As VeiculoTransportadorBP
		Dim VeiculoTransportadorBO As VeiculoTransportadorBO = Nothing

		Try

			VeiculoTransportadorBPServerOrigem = New VeiculoTransportadorBP(ServidorBDados, usuarioVO)
			VeiculoTransportadorBPLocalDestino = New VeiculoTransportadorBP(LocalBDados, usuarioVO)

			VeiculoTransportadorBO = New VeiculoTransportadorBO(LocalBDados)

			Dim arrayDeChaves() As String = SincronizacaoBO.DsChave.Split(";"c)
			' Only the first field is read, so extra fields in DsChave are ignored. A key without
			' any semicolon is taken whole as the id.
			Dim IdVeiculoTransportador As String = arrayDeChaves(0)

			VeiculoTransportadorBO = VeiculoTransportadorBPServerOrigem._obter(IdVeiculoTransportador)

			If VeiculoTransportadorBO IsNot Nothing Then
				VeiculoTransportadorBO.IcSincronizando = True
				VeiculoTransportadorBO.DefinirBDados(LocalBDados)
				VeiculoTransportadorBO._salvar()
			End If

			'Caso tenha passado por todos os métodos anteriores, então faz a exclusão do registro no servidor
			_excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

			Return True

		Catch ex As Exception
			RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela VeiculoTransportador", ex.Message,
			                     AndamentoProcessamento.Erro, QtTotalDeRegistro)
			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

			'Para tratar os casos que a conexão com o servidor caia
			If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
			    ex.Message.IndexOf(
				    "(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") _
			    <> -1) Then
				' A rethrow here leaves the queue entry on the server, because the delete never
				' ran.
				Throw ex
			End If

			Return False
		End Try
	End Function

#End Region

#Region "Scripts Para Add VENDACARTAO"

	''' <summary>
	''' Receives one VendaCartao record; the key order is card-sale id, then user id.
	''' </summary>
	Private Function _receberVendaCartao(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer,
	                                      ByVal QtRegistroProcessado As Integer) As Boolean
		Dim VendaCartaoBPServerOrigem As VendaCartaoBP
		Dim VendaCartaoBPLocalDestino As VendaCartaoBP
		Dim VendaCartaoBO As VendaCartaoBO = Nothing

		Try

			VendaCartaoBPServerOrigem = New VendaCartaoBP(ServidorBDados, usuarioVO)
			VendaCartaoBPLocalDestino = New VendaCartaoBP(LocalBDados, usuarioVO)

			VendaCartaoBO = New VendaCartaoBO(LocalBDados)

			Dim arrayDeChaves() As String = SincronizacaoBO.DsChave.Split(";"c)
			Dim IdVendaCartao As String = arrayDeChaves(0)
			Dim IdUsuariovo As String = arrayDeChaves(1)

			' The two key fields go to _obter in DsChave order.
			VendaCartaoBO = VendaCartaoBPServerOrigem._obter(IdVendaCartao, IdUsuariovo)

			If VendaCartaoBO IsNot Nothing Then
				VendaCartaoBO.IcSincronizando = True
				VendaCartaoBO.DefinirBDados(LocalBDados)
				VendaCartaoBO._salvar()
			End If

			'Caso tenha passado por todos os métodos anteriores, então faz a exclusão do registro no servidor
			_excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

			Return True

		Catch ex As Exception
			RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela VendaCartao", ex.Message,
			                     AndamentoProcessamento.Erro, QtTotalDeRegistro)
			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

			'Para tratar os casos que a conexão com o servidor caia
			If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
			    ex.Message.IndexOf(
				    "(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") _
			    <> -1) Then
				' Rethrown only for the two dropped-connection messages; other errors return False
				' and keep the queue entry.
				Throw ex
			End If

			Return False
		End Try
	End Function

#End Region

#Region "Scripts Para Add VENDACARTAOPORCUPOMFISCAL"

	''' <summary>
	''' Receives one VendaCartaoPorCupomFiscal record. Its key has six fields: sale id, user id,
	''' coupon number, coupon date, emitting ECF number and origin type.
	''' </summary>
	Private Function _receberVendaCartaoPorCupomFiscal(ByVal SincronizacaoBO As SincronizacaoBO,
	                                                   ByVal QtTotalDeRegistro As Integer,
	                                                   ByVal QtRegistroProcessado As Integer) As Boolean
		Dim VendaCartaoPorCupomFiscalBPServerOrigem As VendaCartaoPorCupomFiscalBP
		Dim VendaCartaoPorCupomFiscalBPLocalDestino As VendaCartaoPorCupomFiscalBP
		Dim VendaCartaoPorCupomFiscalBO As VendaCartaoPorCupomFiscalBO = Nothing

		Try

			VendaCartaoPorCupomFiscalBPServerOrigem = New VendaCartaoPorCupomFiscalBP(ServidorBDados, usuarioVO)
			VendaCartaoPorCupomFiscalBPLocalDestino = New VendaCartaoPorCupomFiscalBP(LocalBDados, usuarioVO)

			VendaCartaoPorCupomFiscalBO = New VendaCartaoPorCupomFiscalBO(LocalBDados)

			Dim arrayDeChaves() As String = SincronizacaoBO.DsChave.Split(";"c)
			Dim IdVendaCartao As String = arrayDeChaves(0)
			Dim IdUsuariovo As String = arrayDeChaves(1)
			Dim NuCupomFiscal As String = arrayDeChaves(2)
			' The date stays a string. It is passed to _obter exactly as split from DsChave, with
			' no parsing here.
			Dim DtCupomFiscal As String = arrayDeChaves(3)
			Dim nuECFEmissor As String = arrayDeChaves(4)
			' With fewer than six fields, the index 5 access throws. The Catch reports that and
			' turns it into False.
			Dim tpOrigem As String = arrayDeChaves(5)

			VendaCartaoPorCupomFiscalBO = VendaCartaoPorCupomFiscalBPServerOrigem._obter(IdVendaCartao, IdUsuariovo,
			                                                                             NuCupomFiscal,
			                                                                             DtCupomFiscal, nuECFEmissor,
			                                                                             tpOrigem)

			' The record is saved to the local database only when the server returned it.
			If VendaCartaoPorCupomFiscalBO IsNot Nothing Then
				VendaCartaoPorCupomFiscalBO.IcSincronizando = True
				VendaCartaoPorCupomFiscalBO.DefinirBDados(LocalBDados)
				VendaCartaoPorCupomFiscalBO._salvar()
			End If

			'Caso tenha passado por todos os métodos anteriores, então faz a exclusão do registro no servidor
			_excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

			Return True

		Catch ex As Exception
			RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela VendaCartaoPorCupomFiscal",
			                     ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

			'Para tratar os casos que a conexão com o servidor caia
			If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
			    ex.Message.IndexOf(
				    "(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") _
			    <> -1) Then
				' Rethrown only for the two dropped-connection messages; other errors fall through
				' to False.
				Throw ex
			End If

			Return False
		End Try
	End Function

#End Region

End Class
