' Copies pending records from the local database to the server, one sync entry at a time, with one
' function per table. Each function splits the entry's DsChave on ";" into key parts and loads the
' row through a BP built on LocalBDados. It then points the loaded BO at the server BP's BDados,
' marks it IcSincronizando and saves it there. Only after that does it delete the local sync
' entry. On error it raises Andamento, writes the text log, rethrows only the two connection-loss
' messages and otherwise returns False, so the caller gets a result for the entry instead of an
' exception.
Imports BriviLio.Valor.Comum

Partial Public Class AtualizacaoBP

#Region "Eventos"

#End Region

#Region "método - Privado"

	''' <summary>
	''' Sends one CTe row to the server. DsChave is read as tabela;coddel;numero;codser, and the
	''' four parts reach _obter in that order. Returns True when the entry was handled, including
	''' when no local row matched. Returns False for any error other than the two connection
	''' messages checked in the Catch.
	''' </summary>
	Private Function _enviarCTe(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
		Dim dados As CTeBO = Nothing

		Try
			' Two BPs of the same type: the local one is used only to read the row, and the server
			' one only lends its BDados so the save lands on the server.
			Dim CTeBP As New CTeBP(LocalBDados, usuarioVO)
			Dim CTeBPServidor As New CTeBP(ServidorBDados, usuarioVO)
			dados = New CTeBO(CTeBPServidor.BDados)

			' For example "A;B;C;D" yields tabela "A", coddel "B", numero "C" and codser "D".
			' Parts past the fourth are ignored. Fewer than four throws IndexOutOfRangeException,
			' which the Catch turns into False.
			Dim splitDsChave = SincronizacaoBO.DsChave.Split(";"c)

			Dim tabela As String = CStr(splitDsChave(0))
			Dim coddel As String = CStr(splitDsChave(1))
			Dim numero As String = CStr(splitDsChave(2))
			Dim codser As String = CStr(splitDsChave(3))


			' _obter runs against LocalBDados because CTeBP was built on it.
			Dim _CTe As CTeBO = CTeBP._obter(tabela, coddel, numero, codser)

			dados = _CTe

			' When the lookup returns Nothing, nothing is sent, but the sync entry is still
			' deleted below and True returned. A key with no local row is therefore dropped rather
			' than kept.
			If Not dados Is Nothing Then
				dados.IcSincronizando = True
				' DefinirBDados must come before _salvar. Without it the BO keeps the local
				' connection it was loaded with, and the save would write back into the local
				' database.
				dados.DefinirBDados(CTeBPServidor.BDados)
				dados._salvar()
			End If

			' The entry is deleted only after _salvar returns. If the save throws, control jumps
			' to Catch and the entry stays in place.
			_excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

			Return True

		Catch ex As Exception
			' Reports the failure through the progress event, with the processed count and total
			' unchanged, before logging it.
			RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela CTe", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Sincronizando, QtTotalDeRegistro)

			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

			' Matching is by exact substring of the message text. These two connection errors
			' leave the method as exceptions, and any message worded differently falls through to
			' Return False.
			If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
				Throw ex
			End If
			If (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
				Throw ex
			End If

			' Every other failure, such as a malformed DsChave or a save error, yields False with
			' the sync entry left untouched.
			Return False
		End Try
	End Function

	''' <summary>
	''' Same flow as _enviarCTe, but the key has five parts: tabela;coddel;numero;codser;codemi. All
	''' five are needed by _obter.
	''' </summary>
	Private Function _enviarCteMDFe(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
		Dim dados As CteMDFeBO = Nothing

		Try
			Dim CteMDFeBP As New CteMDFeBP(LocalBDados, usuarioVO)
			Dim CteMDFeBPServidor As New CteMDFeBP(ServidorBDados, usuarioVO)
			dados = New CteMDFeBO(CteMDFeBPServidor.BDados)

			Dim splitDsChave = SincronizacaoBO.DsChave.Split(";"c)

			Dim tabela As String = CStr(splitDsChave(0))
			Dim coddel As String = CStr(splitDsChave(1))
			Dim numero As String = CStr(splitDsChave(2))
			Dim codser As String = CStr(splitDsChave(3))
			' A DsChave with only the four CTe-style parts fails here on index 4, and the method
			' returns False.
			Dim codemi As String = CStr(splitDsChave(4))


			Dim _CteMDFe As CteMDFeBO = CteMDFeBP._obter(tabela, coddel, numero, codser, codemi)

			dados = _CteMDFe

			' A missing local row still leads to deletion of the sync entry and a True result.
			If Not dados Is Nothing Then
				dados.IcSincronizando = True
				dados.DefinirBDados(CteMDFeBPServidor.BDados)
				dados._salvar()
			End If

			_excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

			Return True

		Catch ex As Exception
			RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela CteMDFe", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Sincronizando, QtTotalDeRegistro)

			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

			If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
				Throw ex
			End If
			If (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
				Throw ex
			End If

			Return False
		End Try
	End Function

	''' <summary>
	''' Same flow for CTRC, with the key laid out as tabela;coddel;serie;numero. Serie comes before
	''' numero here, the reverse of CTe. For example "T;1;S;99" gives serie "S" and numero "99".
	''' </summary>
	Private Function _enviarCTRC(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
		Dim dados As CTRCBO = Nothing

		Try
			Dim CTRCBP As New CTRCBP(LocalBDados, usuarioVO)
			Dim CTRCBPServidor As New CTRCBP(ServidorBDados, usuarioVO)
			dados = New CTRCBO(CTRCBPServidor.BDados)

			Dim splitDsChave = SincronizacaoBO.DsChave.Split(";"c)

			Dim tabela As String = CStr(splitDsChave(0))
			Dim coddel As String = CStr(splitDsChave(1))
			Dim serie As String = CStr(splitDsChave(2))
			Dim numero As String = CStr(splitDsChave(3))


			' The argument order must match the key order above. Swapping serie and numero would
			' look up a different row, or none.
			Dim _CTRC As CTRCBO = CTRCBP._obter(tabela, coddel, serie, numero)

			dados = _CTRC

			If Not dados Is Nothing Then
				dados.IcSincronizando = True
				dados.DefinirBDados(CTRCBPServidor.BDados)
				dados._salvar()
			End If

			' The entry is deleted even when _obter found nothing.
			_excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

			Return True

		Catch ex As Exception
			RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela CTRC", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Sincronizando, QtTotalDeRegistro)

			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

			If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
				Throw ex
			End If
			If (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
				Throw ex
			End If

			Return False
		End Try
	End Function

	''' <summary>
	''' Same flow for CTRCEmitido, with a three-part key: tabela;coddel;numero.
	''' </summary>
	Private Function _enviarCTRCEmitido(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
		Dim dados As CTRCEmitidoBO = Nothing

		Try
			Dim CTRCEmitidoBP As New CTRCEmitidoBP(LocalBDados, usuarioVO)
			Dim CTRCEmitidoBPServidor As New CTRCEmitidoBP(ServidorBDados, usuarioVO)
			dados = New CTRCEmitidoBO(CTRCEmitidoBPServidor.BDados)

			Dim splitDsChave = SincronizacaoBO.DsChave.Split(";"c)

			Dim tabela As String = CStr(splitDsChave(0))
			Dim coddel As String = CStr(splitDsChave(1))
			Dim numero As String = CStr(splitDsChave(2))


			' Only the first three parts are read; anything after them is ignored.
			Dim _CTRCEmitido As CTRCEmitidoBO = CTRCEmitidoBP._obter(tabela, coddel, numero)

			dados = _CTRCEmitido

			If Not dados Is Nothing Then
				dados.IcSincronizando = True
				dados.DefinirBDados(CTRCEmitidoBPServidor.BDados)
				dados._salvar()
			End If

			' Reached only when the lookup and any save completed without throwing.
			_excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

			Return True

		Catch ex As Exception
			RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela CTRCEmitido", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Sincronizando, QtTotalDeRegistro)

			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

			If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
				Throw ex
			End If
			If (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
				Throw ex
			End If

			Return False
		End Try
	End Function

	''' <summary>
	''' Same flow for CupomFiscal. The key starts with the cupom number, not coddel:
	''' cupom;dtmovi;coddel;ecf. dtmovi is passed on as text, exactly as stored in DsChave, with no
	''' date parsing here.
	''' </summary>
	Private Function _enviarCupomFiscal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
		Dim dados As CupomFiscalBO = Nothing

		Try
			Dim CupomFiscalBP As New CupomFiscalBP(LocalBDados, usuarioVO)
			Dim CupomFiscalBPServidor As New CupomFiscalBP(ServidorBDados, usuarioVO)
			dados = New CupomFiscalBO(CupomFiscalBPServidor.BDados)

			Dim splitDsChave = SincronizacaoBO.DsChave.Split(";"c)

			Dim cupom As String = CStr(splitDsChave(0))
			Dim dtmovi As String = CStr(splitDsChave(1))
			Dim coddel As String = CStr(splitDsChave(2))
			Dim ecf As String = CStr(splitDsChave(3))


			' The key order passed to _obter is cupom, dtmovi, coddel, ecf, matching the split
			' positions 0 to 3.
			Dim _CupomFiscal As CupomFiscalBO = CupomFiscalBP._obter(cupom, dtmovi, coddel, ecf)

			dados = _CupomFiscal

			If Not dados Is Nothing Then
				dados.IcSincronizando = True
				dados.DefinirBDados(CupomFiscalBPServidor.BDados)
				' Unlike every other method in this file, this one calls _salvar with an argument,
				' False. Its meaning is defined by CupomFiscalBO.
				dados._salvar(False)
			End If

			_excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

			Return True

		Catch ex As Exception
			RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela CupomFiscal", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Sincronizando, QtTotalDeRegistro)

			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

			If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
				Throw ex
			End If
			If (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
				Throw ex
			End If

			Return False
		End Try
	End Function

	''' <summary>
	''' Same flow for DepositoCCBancaria, with a two-part key: coddel;coddep.
	''' </summary>
	Private Function _enviarDepositoCCBancaria(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
		Dim dados As DepositoCCBancariaBO = Nothing

		Try
			Dim DepositoCCBancariaBP As New DepositoCCBancariaBP(LocalBDados, usuarioVO)
			Dim DepositoCCBancariaBPServidor As New DepositoCCBancariaBP(ServidorBDados, usuarioVO)
			dados = New DepositoCCBancariaBO(DepositoCCBancariaBPServidor.BDados)

			Dim splitDsChave = SincronizacaoBO.DsChave.Split(";"c)

			Dim coddel As String = CStr(splitDsChave(0))
			Dim coddep As String = CStr(splitDsChave(1))


			' Both parts are passed in split order. A key with a single part fails at index 1 and
			' returns False.
			Dim _DepositoCCBancaria As DepositoCCBancariaBO = DepositoCCBancariaBP._obter(coddel, coddep)

			dados = _DepositoCCBancaria

			If Not dados Is Nothing Then
				dados.IcSincronizando = True
				dados.DefinirBDados(DepositoCCBancariaBPServidor.BDados)
				dados._salvar()
			End If

			' Runs only after a successful save or a lookup that found nothing.
			_excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

			Return True

		Catch ex As Exception
			RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela DepositoCCBancaria", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Sincronizando, QtTotalDeRegistro)

			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

			If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
				Throw ex
			End If
			If (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
				Throw ex
			End If

			Return False
		End Try
	End Function

	''' <summary>
	''' Same flow for DesbloqueioBico, with a two-part key: coddel;numero.
	''' </summary>
	Private Function _enviarDesbloqueioBico(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
		Dim dados As DesbloqueioBicoBO = Nothing

		Try
			Dim DesbloqueioBicoBP As New DesbloqueioBicoBP(LocalBDados, usuarioVO)
			Dim DesbloqueioBicoBPServidor As New DesbloqueioBicoBP(ServidorBDados, usuarioVO)
			dados = New DesbloqueioBicoBO(DesbloqueioBicoBPServidor.BDados)

			Dim splitDsChave = SincronizacaoBO.DsChave.Split(";"c)

			Dim coddel As String = CStr(splitDsChave(0))
			Dim numero As String = CStr(splitDsChave(1))


			' The lookup reads only the local database; the server connection is used solely for
			' the save below.
			Dim _DesbloqueioBico As DesbloqueioBicoBO = DesbloqueioBicoBP._obter(coddel, numero)

			dados = _DesbloqueioBico

			If Not dados Is Nothing Then
				dados.IcSincronizando = True
				dados.DefinirBDados(DesbloqueioBicoBPServidor.BDados)
				dados._salvar()
			End If

			' A key that matched no local row is removed here without sending anything.
			_excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

			Return True

		Catch ex As Exception
			RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela DesbloqueioBico", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Sincronizando, QtTotalDeRegistro)

			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

			If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
				Throw ex
			End If
			If (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
				Throw ex
			End If

			Return False
		End Try
	End Function

	''' <summary>
	''' Same flow for Descarga, with the key laid out as coddel;numero;serie. Numero precedes serie
	''' here, the opposite of CTRC. For example "1;99;S" gives numero "99" and serie "S".
	''' </summary>
	Private Function _enviarDescarga(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
		Dim dados As DescargaBO = Nothing

		Try
			Dim DescargaBP As New DescargaBP(LocalBDados, usuarioVO)
			Dim DescargaBPServidor As New DescargaBP(ServidorBDados, usuarioVO)
			dados = New DescargaBO(DescargaBPServidor.BDados)

			Dim splitDsChave = SincronizacaoBO.DsChave.Split(";"c)

			Dim coddel As String = CStr(splitDsChave(0))
			Dim numero As String = CStr(splitDsChave(1))
			Dim serie As String = CStr(splitDsChave(2))


			' The argument order follows the split positions, so a key built in CTRC order would
			' look up the wrong row.
			Dim _Descarga As DescargaBO = DescargaBP._obter(coddel, numero, serie)

			dados = _Descarga

			If Not dados Is Nothing Then
				dados.IcSincronizando = True
				dados.DefinirBDados(DescargaBPServidor.BDados)
				dados._salvar()
			End If

			_excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

			Return True

		Catch ex As Exception
			RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Descarga", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Sincronizando, QtTotalDeRegistro)

			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

			If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
				Throw ex
			End If
			If (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
				Throw ex
			End If

			Return False
		End Try
	End Function

	''' <summary>
	''' Same flow for DescontinuidadeEncerranteBico, with a two-part key: coddel;numero.
	''' </summary>
	Private Function _enviarDescontinuidadeEncerranteBico(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
		Dim dados As DescontinuidadeEncerranteBicoBO = Nothing

		Try
			Dim DescontinuidadeEncerranteBicoBP As New DescontinuidadeEncerranteBicoBP(LocalBDados, usuarioVO)
			Dim DescontinuidadeEncerranteBicoBPServidor As New DescontinuidadeEncerranteBicoBP(ServidorBDados, usuarioVO)
			dados = New DescontinuidadeEncerranteBicoBO(DescontinuidadeEncerranteBicoBPServidor.BDados)

			Dim splitDsChave = SincronizacaoBO.DsChave.Split(";"c)

			Dim coddel As String = CStr(splitDsChave(0))
			Dim numero As String = CStr(splitDsChave(1))


			Dim _DescontinuidadeEncerranteBico As DescontinuidadeEncerranteBicoBO = DescontinuidadeEncerranteBicoBP._obter(coddel, numero)

			dados = _DescontinuidadeEncerranteBico

			' IcSincronizando is set on the BO before the save, and the server connection is
			' assigned before _salvar is called.
			If Not dados Is Nothing Then
				dados.IcSincronizando = True
				dados.DefinirBDados(DescontinuidadeEncerranteBicoBPServidor.BDados)
				dados._salvar()
			End If

			_excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

			Return True

		Catch ex As Exception
			RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela DescontinuidadeEncerranteBico", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Sincronizando, QtTotalDeRegistro)

			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

			If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
				Throw ex
			End If
			If (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
				Throw ex
			End If

			Return False
		End Try
	End Function

	''' <summary>
	''' Same flow for DescontoFidelidadeAdministradora. Its key does not start with coddel; it is
	''' codigo;iddescadminis.
	''' </summary>
	Private Function _enviarDescontoFidelidadeAdministradora(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
		Dim dados As DescontoFidelidadeAdministradoraBO = Nothing

		Try
			Dim DescontoFidelidadeAdministradoraBP As New DescontoFidelidadeAdministradoraBP(LocalBDados, usuarioVO)
			Dim DescontoFidelidadeAdministradoraBPServidor As New DescontoFidelidadeAdministradoraBP(ServidorBDados, usuarioVO)
			dados = New DescontoFidelidadeAdministradoraBO(DescontoFidelidadeAdministradoraBPServidor.BDados)

			Dim splitDsChave = SincronizacaoBO.DsChave.Split(";"c)

			Dim codigo As String = CStr(splitDsChave(0))
			Dim iddescadminis As String = CStr(splitDsChave(1))


			' Both parts stay strings; any conversion to the column types happens inside _obter.
			Dim _DescontoFidelidadeAdministradora As DescontoFidelidadeAdministradoraBO = DescontoFidelidadeAdministradoraBP._obter(codigo, iddescadminis)

			dados = _DescontoFidelidadeAdministradora

			If Not dados Is Nothing Then
				dados.IcSincronizando = True
				dados.DefinirBDados(DescontoFidelidadeAdministradoraBPServidor.BDados)
				dados._salvar()
			End If

			_excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

			Return True

		Catch ex As Exception
			RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela DescontoFidelidadeAdministradora", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Sincronizando, QtTotalDeRegistro)

			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

			If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
				Throw ex
			End If
			If (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
				Throw ex
			End If

			Return False
		End Try
	End Function

	''' <summary>
	''' Same flow for DescontoFidelidadeAdministradoraAbastecimento, with a two-part key: coddel;id.
	''' </summary>
	Private Function _enviarDescontoFidelidadeAdministradoraAbastecimento(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
		Dim dados As DescontoFidelidadeAdministradoraAbastecimentoBO = Nothing

		Try
			Dim DescontoFidelidadeAdministradoraAbastecimentoBP As New DescontoFidelidadeAdministradoraAbastecimentoBP(LocalBDados, usuarioVO)
			Dim DescontoFidelidadeAdministradoraAbastecimentoBPServidor As New DescontoFidelidadeAdministradoraAbastecimentoBP(ServidorBDados, usuarioVO)
			dados = New DescontoFidelidadeAdministradoraAbastecimentoBO(DescontoFidelidadeAdministradoraAbastecimentoBPServidor.BDados)

			Dim splitDsChave = SincronizacaoBO.DsChave.Split(";"c)

			Dim coddel As String = CStr(splitDsChave(0))
			Dim id As String = CStr(splitDsChave(1))


			' The id part is passed as text straight from DsChave.
			Dim _DescontoFidelidadeAdministradoraAbastecimento As DescontoFidelidadeAdministradoraAbastecimentoBO = DescontoFidelidadeAdministradoraAbastecimentoBP._obter(coddel, id)

			dados = _DescontoFidelidadeAdministradoraAbastecimento

			If Not dados Is Nothing Then
				dados.IcSincronizando = True
				dados.DefinirBDados(DescontoFidelidadeAdministradoraAbastecimentoBPServidor.BDados)
				dados._salvar()
			End If

			' As in the other methods, the entry is removed only after the save returns or when no
			' local row was found.
			_excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

			Return True

		Catch ex As Exception
			RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela DescontoFidelidadeAdministradoraAbastecimento", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Sincronizando, QtTotalDeRegistro)

			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

			If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
				Throw ex
			End If
			' A connection lost mid-save surfaces to the caller here rather than as False, and the
			' sync entry stays in place.
			If (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
				Throw ex
			End If

			Return False
		End Try
	End Function

#End Region

End Class
