' Pushes locally recorded changes to the server database, handling one pending synchronization
' entry per call, with a separate method for each of twelve entity types. Every method follows the
' same path. It builds a BP for the local database and one for the server, and splits the entry's
' semicolon-separated dsChave into key parts. It then loads the record locally with _obter,
' switches the loaded object to the server connection with DefinirBDados and saves it, and finally
' removes the pending entry through _excluirSincronizacaoLocal. All methods share LocalBDados,
' ServidorBDados and usuarioVO from the rest of the class and report failures through the
' Andamento event. True means the entry was handled and removed; False means it failed and was
' left in place; two connection-loss messages are rethrown to the caller instead of becoming
' False.
Imports System.Data.SqlClient

Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.OFX.Sincronizacao

Partial Public Class AtualizacaoBP

#Region "Eventos"
#End Region

#Region "Métodos Privados"

''' <summary>
''' Sends one ExtratoOFX record, keyed by idNaturezaContabil and IdBalancoPatrimonialItem, from the
''' local database to the server. QtTotalDeRegistro and QtRegistroProcessado are used only to fill
''' the Andamento event when something fails.
''' </summary>
Private Function _enviarExtratoOFX(ByVal SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
	Dim ExtratoOFXBPLocal As ExtratoOFXBP
	Dim ExtratoOFXBPServidor As ExtratoOFXBP
	Dim ExtratoOFXBOLocal As ExtratoOFXBO
    Dim chave As String()
        Dim idNaturezaContabil As String
        Dim IdBalancoPatrimonialItem As String
    
	ExtratoOFXBOLocal = Nothing
	Try
		ExtratoOFXBPLocal = New ExtratoOFXBP(Me.LocalBDados, Me.usuarioVO)
		ExtratoOFXBPServidor = New ExtratoOFXBP(Me.ServidorBDados, Me.usuarioVO)
		' This server-bound instance is replaced by the result of _obter below, so the object that
		' actually gets saved is the one read from the local database.
		ExtratoOFXBOLocal = New ExtratoOFXBO(ExtratoOFXBPServidor.BDados)

        ' dsChave holds the key parts joined by semicolons, in the order _obter expects. For
        ' "15;203", chave(0) is "15" and chave(1) is "203". A key with only one part makes
        ' chave(1) raise IndexOutOfRangeException, and a Nothing dsChave raises
        ' NullReferenceException; the Catch turns both into a False result.
        chave = SincronizacaoBO.dsChave.Split(";")
        idNaturezaContabil = chave(0)
        IdBalancoPatrimonialItem = chave(1)
		' Reads the record through the local connection; a Nothing result means there is no local
		' row for this key.
		ExtratoOFXBOLocal = ExtratoOFXBPLocal._obter(idNaturezaContabil, IdBalancoPatrimonialItem)

		' When no local record is found, nothing is sent, but execution still reaches
		' _excluirSincronizacaoLocal, so the pending entry is removed either way.
		If ExtratoOFXBOLocal IsNot Nothing Then
			' The flag is set before the save so that it is already in effect while _salvar runs
			' against the server.
			ExtratoOFXBOLocal.IcSincronizando = True
			' Must come before _salvar. The object was read with the local connection, and this
			' swaps its BDados to the server's, so the save is issued through the server
			' connection rather than the one it was loaded from.
			ExtratoOFXBOLocal.DefinirBDados(ExtratoOFXBPServidor.BDados)
			ExtratoOFXBOLocal._salvar()
		End If

		' Reached only if the lookup and save raised no exception; if _salvar throws, the entry is
		' not removed and the method returns False or rethrows.
		Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

		Return True

	Catch ex As Exception
		' Reports the failure with state Erro, passing the processed and total counts received
		' from the caller unchanged, before the exception is written to the text error log.
		RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ExtratoOFX", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
		LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

		' Only two message fragments are rethrown: a closed connection state and a connection
		' forcibly cancelled by the remote host. The test is a plain substring search on this
		' exact Portuguese text, so a differently worded or localized message falls through to
		' Return False.
		If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
			Throw ex

		ElseIf ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
			Throw ex

		End If

		' Any other failure, such as a malformed key or a rejected save, yields False and leaves
		' the pending entry in place.
		Return False

	End Try

End Function

''' <summary>
''' Same flow as _enviarExtratoOFX for ExtratoTEF records, with the key split into idExtrato and
''' idExtratoItem.
''' </summary>
Private Function _enviarExtratoTEF(ByVal SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
	Dim ExtratoTefBPLocal As ExtratoTefBP
	Dim ExtratoTefBPServidor As ExtratoTefBP
	Dim ExtratoTEFBOLocal As ExtratoTEFBO
    Dim chave As String()
        Dim idExtrato As String
        Dim idExtratoItem As String
    
	ExtratoTEFBOLocal = Nothing
	Try
		ExtratoTefBPLocal = New ExtratoTefBP(Me.LocalBDados, Me.usuarioVO)
		ExtratoTefBPServidor = New ExtratoTefBP(Me.ServidorBDados, Me.usuarioVO)
		ExtratoTEFBOLocal = New ExtratoTEFBO(ExtratoTefBPServidor.BDados)

        ' For a key "8;2", idExtrato is "8" and idExtratoItem is "2"; any parts past the second
        ' are ignored.
        chave = SincronizacaoBO.dsChave.Split(";")
        idExtrato = chave(0)
        idExtratoItem = chave(1)
		ExtratoTEFBOLocal = ExtratoTefBPLocal._obter(idExtrato, idExtratoItem)

		If ExtratoTEFBOLocal IsNot Nothing Then
			ExtratoTEFBOLocal.IcSincronizando = True
			ExtratoTEFBOLocal.DefinirBDados(ExtratoTefBPServidor.BDados)
			ExtratoTEFBOLocal._salvar()
		End If

		' The entry is removed even when no local ExtratoTEF matched the key.
		Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

		Return True

	Catch ex As Exception
		RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ExtratoTEF", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
		LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

		' Same two rethrown connection messages as the other methods; every other exception ends
		' in Return False.
		If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
			Throw ex

		ElseIf ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
			Throw ex

		End If

		Return False

	End Try

End Function

''' <summary>
''' Single-part key variant: only the first segment of dsChave is used as idFabricanteBomba, so "31"
''' and "31;9" both look up "31".
''' </summary>
Private Function _enviarFabricanteBomba(ByVal SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
	Dim FabricanteBombaBPLocal As FabricanteBombaBP
	Dim FabricanteBombaBPServidor As FabricanteBombaBP
	Dim FabricanteBombaBOLocal As FabricanteBombaBO
    Dim chave As String()
        Dim idFabricanteBomba As String
    
	FabricanteBombaBOLocal = Nothing
	Try
		FabricanteBombaBPLocal = New FabricanteBombaBP(Me.LocalBDados, Me.usuarioVO)
		FabricanteBombaBPServidor = New FabricanteBombaBP(Me.ServidorBDados, Me.usuarioVO)
		FabricanteBombaBOLocal = New FabricanteBombaBO(FabricanteBombaBPServidor.BDados)

        ' Splitting a key with no semicolon returns a one-element array, so chave(0) is then the
        ' whole dsChave and no index error can occur here.
        chave = SincronizacaoBO.dsChave.Split(";")
        idFabricanteBomba = chave(0)
		FabricanteBombaBOLocal = FabricanteBombaBPLocal._obter(idFabricanteBomba)

		If FabricanteBombaBOLocal IsNot Nothing Then
			FabricanteBombaBOLocal.IcSincronizando = True
			FabricanteBombaBOLocal.DefinirBDados(FabricanteBombaBPServidor.BDados)
			FabricanteBombaBOLocal._salvar()
		End If

		' Removal happens whether or not a local FabricanteBomba was found and saved.
		Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

		Return True

	Catch ex As Exception
		RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela FabricanteBomba", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
		LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

		If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
			Throw ex

		ElseIf ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
			Throw ex

		End If

		Return False

	End Try

End Function

''' <summary>
''' FaturamentoCartoes uses a two-part key with the faturamento id first and the pessoa id second;
''' the dsChave order must match the parameter order of this BP's _obter.
''' </summary>
Private Function _enviarFaturamentoCartoes(ByVal SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
	Dim FaturamentoCartoesBPLocal As FaturamentoCartoesBP
	Dim FaturamentoCartoesBPServidor As FaturamentoCartoesBP
	Dim FaturamentoCartoesBOLocal As FaturamentoCartoesBO
    Dim chave As String()
        Dim idFaturamento As String
        Dim idpessoa As String
    
	FaturamentoCartoesBOLocal = Nothing
	Try
		FaturamentoCartoesBPLocal = New FaturamentoCartoesBP(Me.LocalBDados, Me.usuarioVO)
		FaturamentoCartoesBPServidor = New FaturamentoCartoesBP(Me.ServidorBDados, Me.usuarioVO)
		FaturamentoCartoesBOLocal = New FaturamentoCartoesBO(FaturamentoCartoesBPServidor.BDados)

        chave = SincronizacaoBO.dsChave.Split(";")
        idFaturamento = chave(0)
        idpessoa = chave(1)
		' For "40;12", idFaturamento is "40" and idpessoa is "12"; swapping the parts in dsChave
		' would look up a different record or none.
		FaturamentoCartoesBOLocal = FaturamentoCartoesBPLocal._obter(idFaturamento, idpessoa)

		If FaturamentoCartoesBOLocal IsNot Nothing Then
			FaturamentoCartoesBOLocal.IcSincronizando = True
			FaturamentoCartoesBOLocal.DefinirBDados(FaturamentoCartoesBPServidor.BDados)
			FaturamentoCartoesBOLocal._salvar()
		End If

		Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

		Return True

	Catch ex As Exception
		' Reports the error under the FaturamentoCartoes table label, then logs it with the full
		' exception.
		RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela FaturamentoCartoes", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
		LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

		If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
			Throw ex

		ElseIf ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
			Throw ex

		End If

		Return False

	End Try

End Function

''' <summary>
''' FecDiario records are keyed by a person id and a closing date, in that order.
''' </summary>
Private Function _enviarFecDiario(ByVal SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
	Dim FecDiarioBPLocal As FecDiarioBP
	Dim FecDiarioBPServidor As FecDiarioBP
	Dim FecDiarioBOLocal As FecDiarioBO
    Dim chave As String()
        Dim idPessoa As String
        Dim dtFechamento As String
    
	FecDiarioBOLocal = Nothing
	Try
		FecDiarioBPLocal = New FecDiarioBP(Me.LocalBDados, Me.usuarioVO)
		FecDiarioBPServidor = New FecDiarioBP(Me.ServidorBDados, Me.usuarioVO)
		FecDiarioBOLocal = New FecDiarioBO(FecDiarioBPServidor.BDados)

        chave = SincronizacaoBO.dsChave.Split(";")
        idPessoa = chave(0)
        ' dtFechamento stays a String and is passed to _obter exactly as written in dsChave; no
        ' date parsing or format conversion happens in this method.
        dtFechamento = chave(1)
		FecDiarioBOLocal = FecDiarioBPLocal._obter(idPessoa, dtFechamento)

		If FecDiarioBOLocal IsNot Nothing Then
			FecDiarioBOLocal.IcSincronizando = True
			FecDiarioBOLocal.DefinirBDados(FecDiarioBPServidor.BDados)
			FecDiarioBOLocal._salvar()
		End If

		' Runs after a successful save or when no local FecDiario exists for the key.
		Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

		Return True

	Catch ex As Exception
		RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela FecDiario", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
		LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

		If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
			Throw ex

		ElseIf ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
			Throw ex

		End If

		Return False

	End Try

End Function

''' <summary>
''' FechamentoCartao records use a two-part key, idpessoa first and idFechamentoCartao second.
''' </summary>
Private Function _enviarFechamentoCartao(ByVal SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
	Dim FechamentoCartaoBPLocal As FechamentoCartaoBP
	Dim FechamentoCartaoBPServidor As FechamentoCartaoBP
	Dim FechamentoCartaoBOLocal As FechamentoCartaoBO
    Dim chave As String()
        Dim idpessoa As String
        Dim idFechamentoCartao As String
    
	FechamentoCartaoBOLocal = Nothing
	Try
		FechamentoCartaoBPLocal = New FechamentoCartaoBP(Me.LocalBDados, Me.usuarioVO)
		FechamentoCartaoBPServidor = New FechamentoCartaoBP(Me.ServidorBDados, Me.usuarioVO)
		FechamentoCartaoBOLocal = New FechamentoCartaoBO(FechamentoCartaoBPServidor.BDados)

        chave = SincronizacaoBO.dsChave.Split(";")
        idpessoa = chave(0)
        idFechamentoCartao = chave(1)
		' A one-part dsChave fails at chave(1) before this call, so the method returns False
		' without touching either database.
		FechamentoCartaoBOLocal = FechamentoCartaoBPLocal._obter(idpessoa, idFechamentoCartao)

		If FechamentoCartaoBOLocal IsNot Nothing Then
			FechamentoCartaoBOLocal.IcSincronizando = True
			FechamentoCartaoBOLocal.DefinirBDados(FechamentoCartaoBPServidor.BDados)
			FechamentoCartaoBOLocal._salvar()
		End If

		' Leaves the pending entry only when an exception occurred above.
		Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

		Return True

	Catch ex As Exception
		RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela FechamentoCartao", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
		LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

		If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
			Throw ex

		ElseIf ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
			Throw ex

		End If

		Return False

	End Try

End Function

''' <summary>
''' Three-part key variant: idFechamentoCartao, idFechamentoCartaoBandeira and
''' idInstituicaoFinanceira, in that order.
''' </summary>
Private Function _enviarFechamentoCartaoBandeira(ByVal SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
	Dim FechamentoCartaoBandeiraBPLocal As FechamentoCartaoBandeiraBP
	Dim FechamentoCartaoBandeiraBPServidor As FechamentoCartaoBandeiraBP
	Dim FechamentoCartaoBandeiraBOLocal As FechamentoCartaoBandeiraBO
    Dim chave As String()
        Dim idFechamentoCartao As String
        Dim idFechamentoCartaoBandeira As String
        Dim idInstituicaoFinanceira As String
    
	FechamentoCartaoBandeiraBOLocal = Nothing
	Try
		FechamentoCartaoBandeiraBPLocal = New FechamentoCartaoBandeiraBP(Me.LocalBDados, Me.usuarioVO)
		FechamentoCartaoBandeiraBPServidor = New FechamentoCartaoBandeiraBP(Me.ServidorBDados, Me.usuarioVO)
		FechamentoCartaoBandeiraBOLocal = New FechamentoCartaoBandeiraBO(FechamentoCartaoBandeiraBPServidor.BDados)

        chave = SincronizacaoBO.dsChave.Split(";")
        idFechamentoCartao = chave(0)
        idFechamentoCartaoBandeira = chave(1)
        ' For "10;3;7" the parts are "10", "3" and "7". A two-part key fails here with
        ' IndexOutOfRangeException and the method returns False.
        idInstituicaoFinanceira = chave(2)
		FechamentoCartaoBandeiraBOLocal = FechamentoCartaoBandeiraBPLocal._obter(idFechamentoCartao, idFechamentoCartaoBandeira, idInstituicaoFinanceira)

		If FechamentoCartaoBandeiraBOLocal IsNot Nothing Then
			FechamentoCartaoBandeiraBOLocal.IcSincronizando = True
			FechamentoCartaoBandeiraBOLocal.DefinirBDados(FechamentoCartaoBandeiraBPServidor.BDados)
			' Saved through the server connection set on the line above.
			FechamentoCartaoBandeiraBOLocal._salvar()
		End If

		Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

		Return True

	Catch ex As Exception
		RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela FechamentoCartaoBandeira", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
		LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

		If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
			Throw ex

		ElseIf ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
			Throw ex

		End If

		Return False

	End Try

End Function

''' <summary>
''' FechamentoDiario records are identified by idFechamentoDiario alone.
''' </summary>
Private Function _enviarFechamentoDiario(ByVal SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
	Dim FechamentoDiarioBPLocal As FechamentoDiarioBP
	Dim FechamentoDiarioBPServidor As FechamentoDiarioBP
	Dim FechamentoDiarioBOLocal As FechamentoDiarioBO
    Dim chave As String()
        Dim idFechamentoDiario As String
    
	FechamentoDiarioBOLocal = Nothing
	Try
		FechamentoDiarioBPLocal = New FechamentoDiarioBP(Me.LocalBDados, Me.usuarioVO)
		FechamentoDiarioBPServidor = New FechamentoDiarioBP(Me.ServidorBDados, Me.usuarioVO)
		FechamentoDiarioBOLocal = New FechamentoDiarioBO(FechamentoDiarioBPServidor.BDados)

        chave = SincronizacaoBO.dsChave.Split(";")
        idFechamentoDiario = chave(0)
		' Any extra segments in dsChave after the first are ignored for this table.
		FechamentoDiarioBOLocal = FechamentoDiarioBPLocal._obter(idFechamentoDiario)

		If FechamentoDiarioBOLocal IsNot Nothing Then
			FechamentoDiarioBOLocal.IcSincronizando = True
			FechamentoDiarioBOLocal.DefinirBDados(FechamentoDiarioBPServidor.BDados)
			FechamentoDiarioBOLocal._salvar()
		End If

		Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

		Return True

	Catch ex As Exception
		RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela FechamentoDiario", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
		LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

		If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
			Throw ex

		ElseIf ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
			Throw ex

		End If

		Return False

	End Try

End Function

''' <summary>
''' Feriado records are keyed only by their date text, taken as the first segment of dsChave.
''' </summary>
Private Function _enviarFeriado(ByVal SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
	Dim FeriadoBPLocal As FeriadoBP
	Dim FeriadoBPServidor As FeriadoBP
	Dim FeriadoBOLocal As FeriadoBO
    Dim chave As String()
        Dim dtFeriado As String
    
	FeriadoBOLocal = Nothing
	Try
		FeriadoBPLocal = New FeriadoBP(Me.LocalBDados, Me.usuarioVO)
		FeriadoBPServidor = New FeriadoBP(Me.ServidorBDados, Me.usuarioVO)
		FeriadoBOLocal = New FeriadoBO(FeriadoBPServidor.BDados)

        chave = SincronizacaoBO.dsChave.Split(";")
        ' The date is kept as text, so it must already be in the form _obter expects; nothing here
        ' validates or reformats it.
        dtFeriado = chave(0)
		FeriadoBOLocal = FeriadoBPLocal._obter(dtFeriado)

		If FeriadoBOLocal IsNot Nothing Then
			FeriadoBOLocal.IcSincronizando = True
			FeriadoBOLocal.DefinirBDados(FeriadoBPServidor.BDados)
			FeriadoBOLocal._salvar()
		End If

		' The entry is removed even when no local Feriado exists for that date.
		Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

		Return True

	Catch ex As Exception
		RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Feriado", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
		LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

		If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
			Throw ex

		ElseIf ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
			Throw ex

		End If

		Return False

	End Try

End Function

''' <summary>
''' FolhaDePagamento records use the payroll id followed by the company id.
''' </summary>
Private Function _enviarFolhaDePagamento(ByVal SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
	Dim FolhaDePagamentoBPLocal As FolhaDePagamentoBP
	Dim FolhaDePagamentoBPServidor As FolhaDePagamentoBP
	Dim FolhaDePagamentoBOLocal As FolhaDePagamentoBO
    Dim chave As String()
        Dim idFolhaDePagamento As String
        Dim idempresa As String
    
	FolhaDePagamentoBOLocal = Nothing
	Try
		FolhaDePagamentoBPLocal = New FolhaDePagamentoBP(Me.LocalBDados, Me.usuarioVO)
		FolhaDePagamentoBPServidor = New FolhaDePagamentoBP(Me.ServidorBDados, Me.usuarioVO)
		FolhaDePagamentoBOLocal = New FolhaDePagamentoBO(FolhaDePagamentoBPServidor.BDados)

        chave = SincronizacaoBO.dsChave.Split(";")
        idFolhaDePagamento = chave(0)
        idempresa = chave(1)
		' For "5;1", idFolhaDePagamento is "5" and idempresa is "1".
		FolhaDePagamentoBOLocal = FolhaDePagamentoBPLocal._obter(idFolhaDePagamento, idempresa)

		If FolhaDePagamentoBOLocal IsNot Nothing Then
			FolhaDePagamentoBOLocal.IcSincronizando = True
			FolhaDePagamentoBOLocal.DefinirBDados(FolhaDePagamentoBPServidor.BDados)
			FolhaDePagamentoBOLocal._salvar()
		End If

		Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

		Return True

	Catch ex As Exception
		RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela FolhaDePagamento", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
		LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

		If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
			Throw ex

		ElseIf ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
			Throw ex

		End If

		Return False

	End Try

End Function

''' <summary>
''' Three-part key variant ordered idPessoa, idFolhaDePagamento, idFolhaDePagamentoFuncionario,
''' which differs from FolhaDePagamento, where the payroll id comes first.
''' </summary>
Private Function _enviarFolhaDePagamentoFuncionario(ByVal SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
	Dim FolhaDePagamentoFuncionarioBPLocal As FolhaDePagamentoFuncionarioBP
	Dim FolhaDePagamentoFuncionarioBPServidor As FolhaDePagamentoFuncionarioBP
	Dim FolhaDePagamentoFuncionarioBOLocal As FolhaDePagamentoFuncionarioBO
    Dim chave As String()
        Dim idPessoa As String
        Dim idFolhaDePagamento As String
        Dim idFolhaDePagamentoFuncionario As String
    
	FolhaDePagamentoFuncionarioBOLocal = Nothing
	Try
		FolhaDePagamentoFuncionarioBPLocal = New FolhaDePagamentoFuncionarioBP(Me.LocalBDados, Me.usuarioVO)
		FolhaDePagamentoFuncionarioBPServidor = New FolhaDePagamentoFuncionarioBP(Me.ServidorBDados, Me.usuarioVO)
		FolhaDePagamentoFuncionarioBOLocal = New FolhaDePagamentoFuncionarioBO(FolhaDePagamentoFuncionarioBPServidor.BDados)

        chave = SincronizacaoBO.dsChave.Split(";")
        idPessoa = chave(0)
        idFolhaDePagamento = chave(1)
        idFolhaDePagamentoFuncionario = chave(2)
		' Each of the three parts must be present in dsChave; a missing third part stops the
		' method before this lookup.
		FolhaDePagamentoFuncionarioBOLocal = FolhaDePagamentoFuncionarioBPLocal._obter(idPessoa, idFolhaDePagamento, idFolhaDePagamentoFuncionario)

		If FolhaDePagamentoFuncionarioBOLocal IsNot Nothing Then
			FolhaDePagamentoFuncionarioBOLocal.IcSincronizando = True
			FolhaDePagamentoFuncionarioBOLocal.DefinirBDados(FolhaDePagamentoFuncionarioBPServidor.BDados)
			FolhaDePagamentoFuncionarioBOLocal._salvar()
		End If

		Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

		Return True

	Catch ex As Exception
		' Reports the error under the FolhaDePagamentoFuncionario table label before logging it.
		RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela FolhaDePagamentoFuncionario", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
		LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

		If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
			Throw ex

		ElseIf ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
			Throw ex

		End If

		Return False

	End Try

End Function

''' <summary>
''' FonteIncidenciaImposto records are identified by a single id, the first segment of dsChave.
''' </summary>
Private Function _enviarFonteIncidenciaImposto(ByVal SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
	Dim FonteIncidenciaImpostoBPLocal As FonteIncidenciaImpostoBP
	Dim FonteIncidenciaImpostoBPServidor As FonteIncidenciaImpostoBP
	Dim FonteIncidenciaImpostoBOLocal As FonteIncidenciaImpostoBO
    Dim chave As String()
        Dim idFonteIncidenciaImposto As String
    
	FonteIncidenciaImpostoBOLocal = Nothing
	Try
		FonteIncidenciaImpostoBPLocal = New FonteIncidenciaImpostoBP(Me.LocalBDados, Me.usuarioVO)
		FonteIncidenciaImpostoBPServidor = New FonteIncidenciaImpostoBP(Me.ServidorBDados, Me.usuarioVO)
		FonteIncidenciaImpostoBOLocal = New FonteIncidenciaImpostoBO(FonteIncidenciaImpostoBPServidor.BDados)

        chave = SincronizacaoBO.dsChave.Split(";")
        idFonteIncidenciaImposto = chave(0)
		FonteIncidenciaImpostoBOLocal = FonteIncidenciaImpostoBPLocal._obter(idFonteIncidenciaImposto)

		If FonteIncidenciaImpostoBOLocal IsNot Nothing Then
			FonteIncidenciaImpostoBOLocal.IcSincronizando = True
			FonteIncidenciaImpostoBOLocal.DefinirBDados(FonteIncidenciaImpostoBPServidor.BDados)
			FonteIncidenciaImpostoBOLocal._salvar()
		End If

		' Removes the pending entry only after the lookup and any save completed without an
		' exception.
		Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

		Return True

	Catch ex As Exception
		RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela FonteIncidenciaImposto", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
		LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

		If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
			Throw ex

		ElseIf ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
			Throw ex

		End If

		' Non-connection failures end here, so the caller receives False and the pending entry
		' stays.
		Return False

	End Try

End Function
#End Region

End Class
