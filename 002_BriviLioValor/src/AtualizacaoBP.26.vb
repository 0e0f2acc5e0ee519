Imports System.Data.SqlClient
Imports System.Exception
Imports System.Windows.Forms
Imports System.EventArgs

Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Comum.Utilitario
Imports BriviLio.Valor.Comum.Crypto

Partial Public Class AtualizacaoBP


	''' <summary>
	''' Copies the receipt record named by one pending entry from the server into the local
	''' database. Returns True once the entry is deleted, even when the server returns Nothing:
	''' then nothing is saved locally but the entry is still removed. Returns False after a
	''' handled failure.
	''' </summary>
	Private Function _receberRecebimentoFiscal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

		Dim RecebimentoFiscalBO As RecebimentoFiscalBO = Nothing

		Try
			Dim RecebimentoFiscalBPServidor As New RecebimentoFiscalBP(ServidorBDados, usuarioVO)
			Dim RecebimentoFiscalBP As New RecebimentoFiscalBP(LocalBDados, usuarioVO)
			RecebimentoFiscalBO = New RecebimentoFiscalBO(LocalBDados)

			' ATRIBUI OS VALORES
			Dim Valores() As String = SincronizacaoBO.DsChave.Split(";"c)
			' DsChave is a positional ';' list read as IdTerminal;IdRecebimentoFiscal, e.g.
			' "5;120" gives "5" and "120". Fields stay strings and go to _obter as they are.
			' Extra fields are ignored, and a missing one throws IndexOutOfRangeException,
			' which the Catch below handles.
			Dim IdTerminal As String = Valores(0)
			Dim IdRecebimentoFiscal As String = Valores(1)

			'Iniciar esta variavel antes de realizar o objetoBP.Obter Poque o Obter atha que ele já foi atualizado pela Sincronização

			RecebimentoFiscalBO = RecebimentoFiscalBPServidor._obter(IdTerminal, IdRecebimentoFiscal)

			' MARCA QUE O REGISTRO ESTA SENDO SINCRONIZADO
			If RecebimentoFiscalBO IsNot Nothing Then
				' Set before the save so the flag is stored with the local row.
				RecebimentoFiscalBO.IcSincronizando = True
				' The record was loaded through the server connection. It is pointed at the
				' local database here so _salvar writes the local copy.
				RecebimentoFiscalBO.DefinirBDados(LocalBDados)
				' The save runs before the pending entry is deleted. If the save throws, the
				' delete is skipped and the entry is kept.
				RecebimentoFiscalBO._salvar()
			End If

			' EXCLUI A SINCRONIZAÇÃO
			Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)


			' INFORMA SUCESSO NA ATUALIZAÇÃO
			Return True

		Catch ex As Exception
			' The progress counts are passed through unchanged. This method never advances
			' them, not even on success.
			RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela RecebimentoFiscal", ex.Message, AndamentoProcessamento.ErrodeSincronizacao, QtTotalDeRegistro)

			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
			' Only these two exact localized SQL Client messages count as a lost connection.
			' Any other text, including the same failure reported in another language, falls
			' through to Return False.
			If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
				ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
				' A lost connection is reported and logged first, then re-raised so it reaches
				' the caller instead of being counted as one failed record.
				Throw ex
			End If
			' Any other failure, including a key with too few fields, leaves the pending entry
			' in place, because the delete runs only after the save.
			Return False
		End Try
	End Function

	''' <summary>
	''' Same steps and failure rules as _receberRecebimentoFiscal, for
	''' RecebimentoFiscalNotaSaida.
	''' </summary>
	Private Function _receberRecebimentoFiscalNotaSaida(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

		Dim RecebimentoFiscalNotaSaidaBO As RecebimentoFiscalNotaSaidaBO = Nothing

		Try
			Dim RecebimentoFiscalNotaSaidaBPServidor As New RecebimentoFiscalNotaSaidaBP(ServidorBDados, usuarioVO)
			Dim RecebimentoFiscalNotaSaidaBP As New RecebimentoFiscalNotaSaidaBP(LocalBDados, usuarioVO)
			RecebimentoFiscalNotaSaidaBO = New RecebimentoFiscalNotaSaidaBO(LocalBDados)

			' ATRIBUI OS VALORES
			Dim Valores() As String = SincronizacaoBO.DsChave.Split(";"c)
			' Key order is IdTerminal;ModeloECF;CupomFiscal;RecebimentoFiscal, and all four
			' fields must be present.
			Dim IdTerminal As String = Valores(0)
			Dim ModeloECF As String = Valores(1)
			Dim CupomFiscal As String = Valores(2)
			Dim RecebimentoFiscal As String = Valores(3)

			'Iniciar esta variavel antes de realizar o objetoBP.Obter Poque o Obter atha que ele já foi atualizado pela Sincronização

			RecebimentoFiscalNotaSaidaBO = RecebimentoFiscalNotaSaidaBPServidor._obter(IdTerminal, ModeloECF, CupomFiscal, RecebimentoFiscal)

			' MARCA QUE O REGISTRO ESTA SENDO SINCRONIZADO
			If RecebimentoFiscalNotaSaidaBO IsNot Nothing Then
				RecebimentoFiscalNotaSaidaBO.IcSincronizando = True
				RecebimentoFiscalNotaSaidaBO.DefinirBDados(LocalBDados)
				RecebimentoFiscalNotaSaidaBO._salvar()
			End If

			' EXCLUI A SINCRONIZAÇÃO
			Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)


			' INFORMA SUCESSO NA ATUALIZAÇÃO
			Return True

		Catch ex As Exception
			RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela RecebimentoFiscalNotaSaida", ex.Message, AndamentoProcessamento.ErrodeSincronizacao, QtTotalDeRegistro)

			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
			If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
				ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
				Throw ex
			End If
			Return False
		End Try
	End Function

	''' <summary>
	''' Same steps and failure rules as _receberRecebimentoFiscal, for RecebimentoNotaSaida.
	''' </summary>
	Private Function _receberRecebimentoNotaSaida(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

		Dim RecebimentoNotaSaidaBO As RecebimentoNotaSaidaBO = Nothing

		Try
			Dim RecebimentoNotaSaidaBPServidor As New RecebimentoNotaSaidaBP(ServidorBDados, usuarioVO)
			Dim RecebimentoNotaSaidaBP As New RecebimentoNotaSaidaBP(LocalBDados, usuarioVO)
			RecebimentoNotaSaidaBO = New RecebimentoNotaSaidaBO(LocalBDados)

			' ATRIBUI OS VALORES
			Dim Valores() As String = SincronizacaoBO.DsChave.Split(";"c)
			' Key order is IdNotaSaida;IdEmpresa;IdParcela;IdRecebimentoNotaSaida, e.g.
			' "10;1;3;2" gives "10", "1", "3" and "2".
			Dim IdNotaSaida As String = Valores(0)
			Dim IdEmpresa As String = Valores(1)
			Dim IdParcela As String = Valores(2)
			Dim IdRecebimentoNotaSaida As String = Valores(3)

			'Iniciar esta variavel antes de realizar o objetoBP.Obter Poque o Obter atha que ele já foi atualizado pela Sincronização

			RecebimentoNotaSaidaBO = RecebimentoNotaSaidaBPServidor._obter(IdNotaSaida, IdEmpresa, IdParcela, IdRecebimentoNotaSaida)

			' MARCA QUE O REGISTRO ESTA SENDO SINCRONIZADO
			If RecebimentoNotaSaidaBO IsNot Nothing Then
				RecebimentoNotaSaidaBO.IcSincronizando = True
				RecebimentoNotaSaidaBO.DefinirBDados(LocalBDados)
				RecebimentoNotaSaidaBO._salvar()
			End If

			' EXCLUI A SINCRONIZAÇÃO
			Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)


			' INFORMA SUCESSO NA ATUALIZAÇÃO
			Return True

		Catch ex As Exception
			RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela RecebimentoNotaSaida", ex.Message, AndamentoProcessamento.ErrodeSincronizacao, QtTotalDeRegistro)

			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
			If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
				ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
				Throw ex
			End If
			Return False
		End Try
	End Function

	''' <summary>
	''' Same steps and failure rules as _receberRecebimentoFiscal, for RecebimentoPeloECF.
	''' </summary>
	Private Function _receberRecebimentoPeloECF(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

		Dim RecebimentoPeloECFBO As RecebimentoPeloECFBO = Nothing

		Try
			Dim RecebimentoPeloECFBPServidor As New RecebimentoPeloECFBP(ServidorBDados, usuarioVO)
			Dim RecebimentoPeloECFBP As New RecebimentoPeloECFBP(LocalBDados, usuarioVO)
			RecebimentoPeloECFBO = New RecebimentoPeloECFBO(LocalBDados)

			' ATRIBUI OS VALORES
			Dim Valores() As String = SincronizacaoBO.DsChave.Split(";"c)
			' Key order is
			' NuUsuario;DtRecebimentoPeloECF;NuCaixa;CdFormaPgto;IdRecebimentoPeloECF. The
			' date field is passed on as the raw text from the key, not parsed here.
			Dim NuUsuario As String = Valores(0)
			Dim DtRecebimentoPeloECF As String = Valores(1)
			Dim NuCaixa As String = Valores(2)
			Dim CdFormaPgto As String = Valores(3)
			Dim IdRecebimentoPeloECF As String = Valores(4)

			'Iniciar esta variavel antes de realizar o objetoBP.Obter Poque o Obter atha que ele já foi atualizado pela Sincronização

			RecebimentoPeloECFBO = RecebimentoPeloECFBPServidor._obter(NuUsuario, DtRecebimentoPeloECF, NuCaixa, CdFormaPgto, IdRecebimentoPeloECF)

			' MARCA QUE O REGISTRO ESTA SENDO SINCRONIZADO
			If RecebimentoPeloECFBO IsNot Nothing Then
				RecebimentoPeloECFBO.IcSincronizando = True
				RecebimentoPeloECFBO.DefinirBDados(LocalBDados)
				RecebimentoPeloECFBO._salvar()
			End If

			' EXCLUI A SINCRONIZAÇÃO
			Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)


			' INFORMA SUCESSO NA ATUALIZAÇÃO
			Return True

		Catch ex As Exception
			RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela RecebimentoPeloECF", ex.Message, AndamentoProcessamento.ErrodeSincronizacao, QtTotalDeRegistro)

			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
			If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
				ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
				Throw ex
			End If
			Return False
		End Try
	End Function

	''' <summary>
	''' Same steps and failure rules as _receberRecebimentoFiscal, for RecebimentoPorCaixa.
	''' </summary>
	Private Function _receberRecebimentoPorCaixa(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

		Dim RecebimentoPorCaixaBO As RecebimentoPorCaixaBO = Nothing

		Try
			Dim RecebimentoPorCaixaBPServidor As New RecebimentoPorCaixaBP(ServidorBDados, usuarioVO)
			Dim RecebimentoPorCaixaBP As New RecebimentoPorCaixaBP(LocalBDados, usuarioVO)
			RecebimentoPorCaixaBO = New RecebimentoPorCaixaBO(LocalBDados)

			' ATRIBUI OS VALORES
			Dim Valores() As String = SincronizacaoBO.DsChave.Split(";"c)
			' Key order is IdRecebimentoPorCaixa;IdMovimentoPorCaixa;IdLancamentoPorCaixa,
			' with the record id first rather than last.
			Dim IdRecebimentoPorCaixa As String = Valores(0)
			Dim IdMovimentoPorCaixa As String = Valores(1)
			Dim IdLancamentoPorCaixa As String = Valores(2)

			'Iniciar esta variavel antes de realizar o objetoBP.Obter Poque o Obter atha que ele já foi atualizado pela Sincronização

			RecebimentoPorCaixaBO = RecebimentoPorCaixaBPServidor._obter(IdRecebimentoPorCaixa, IdMovimentoPorCaixa, IdLancamentoPorCaixa)

			' MARCA QUE O REGISTRO ESTA SENDO SINCRONIZADO
			If RecebimentoPorCaixaBO IsNot Nothing Then
				RecebimentoPorCaixaBO.IcSincronizando = True
				RecebimentoPorCaixaBO.DefinirBDados(LocalBDados)
				RecebimentoPorCaixaBO._salvar()
			End If

			' EXCLUI A SINCRONIZAÇÃO
			Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)


			' INFORMA SUCESSO NA ATUALIZAÇÃO
			Return True

		Catch ex As Exception
			RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela RecebimentoPorCaixa", ex.Message, AndamentoProcessamento.ErrodeSincronizacao, QtTotalDeRegistro)

			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
			If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
				ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
				Throw ex
			End If
			Return False
		End Try
	End Function

	''' <summary>
	''' Same steps and failure rules as _receberRecebimentoFiscal, for
	''' RecebimentoPorLanCcBancaria.
	''' </summary>
	Private Function _receberRecebimentoPorLanCcBancaria(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

		Dim RecebimentoPorLanCcBancariaBO As RecebimentoPorLanCcBancariaBO = Nothing

		Try
			Dim RecebimentoPorLanCcBancariaBPServidor As New RecebimentoPorLanCcBancariaBP(ServidorBDados, usuarioVO)
			Dim RecebimentoPorLanCcBancariaBP As New RecebimentoPorLanCcBancariaBP(LocalBDados, usuarioVO)
			RecebimentoPorLanCcBancariaBO = New RecebimentoPorLanCcBancariaBO(LocalBDados)

			' ATRIBUI OS VALORES
			Dim Valores() As String = SincronizacaoBO.DsChave.Split(";"c)
			' Key order is
			' IdRecebimentoPorLanCcBancaria;IdMovimentoPorLancamentoCcBancaria;IdLancamentoPorCcBancaria,
			' with the record id first.
			Dim IdRecebimentoPorLanCcBancaria As String = Valores(0)
			Dim IdMovimentoPorLancamentoCcBancaria As String = Valores(1)
			Dim IdLancamentoPorCcBancaria As String = Valores(2)

			'Iniciar esta variavel antes de realizar o objetoBP.Obter Poque o Obter atha que ele já foi atualizado pela Sincronização

			RecebimentoPorLanCcBancariaBO = RecebimentoPorLanCcBancariaBPServidor._obter(IdRecebimentoPorLanCcBancaria, IdMovimentoPorLancamentoCcBancaria, IdLancamentoPorCcBancaria)

			' MARCA QUE O REGISTRO ESTA SENDO SINCRONIZADO
			If RecebimentoPorLanCcBancariaBO IsNot Nothing Then
				RecebimentoPorLanCcBancariaBO.IcSincronizando = True
				RecebimentoPorLanCcBancariaBO.DefinirBDados(LocalBDados)
				RecebimentoPorLanCcBancariaBO._salvar()
			End If

			' EXCLUI A SINCRONIZAÇÃO
			Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)


			' INFORMA SUCESSO NA ATUALIZAÇÃO
			Return True

		Catch ex As Exception
			RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela RecebimentoPorLanCcBancaria", ex.Message, AndamentoProcessamento.ErrodeSincronizacao, QtTotalDeRegistro)

			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
			If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
				ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
				Throw ex
			End If
			Return False
		End Try
	End Function

	''' <summary>
	''' Same steps and failure rules as _receberRecebimentoFiscal, for
	''' RecebimentoPorLanCcPessoa.
	''' </summary>
	Private Function _receberRecebimentoPorLanCcPessoa(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

		Dim RecebimentoPorLanCcPessoaBO As RecebimentoPorLanCcPessoaBO = Nothing

		Try
			Dim RecebimentoPorLanCcPessoaBPServidor As New RecebimentoPorLanCcPessoaBP(ServidorBDados, usuarioVO)
			Dim RecebimentoPorLanCcPessoaBP As New RecebimentoPorLanCcPessoaBP(LocalBDados, usuarioVO)
			RecebimentoPorLanCcPessoaBO = New RecebimentoPorLanCcPessoaBO(LocalBDados)

			' ATRIBUI OS VALORES
			Dim Valores() As String = SincronizacaoBO.DsChave.Split(";"c)
			' Key order is
			' IdPessoa;NuSubConta;DtLancamentoPorCc;IdLancamentoCc;IdRecebimentoPorLanCcPessoa,
			' so five fields are required. The date stays as raw text.
			Dim IdPessoa As String = Valores(0)
			Dim NuSubConta As String = Valores(1)
			Dim DtLancamentoPorCc As String = Valores(2)
			Dim IdLancamentoCc As String = Valores(3)
			Dim IdRecebimentoPorLanCcPessoa As String = Valores(4)

			'Iniciar esta variavel antes de realizar o objetoBP.Obter Poque o Obter atha que ele já foi atualizado pela Sincronização

			RecebimentoPorLanCcPessoaBO = RecebimentoPorLanCcPessoaBPServidor._obter(IdPessoa, NuSubConta, DtLancamentoPorCc, IdLancamentoCc, IdRecebimentoPorLanCcPessoa)

			' MARCA QUE O REGISTRO ESTA SENDO SINCRONIZADO
			If RecebimentoPorLanCcPessoaBO IsNot Nothing Then
				RecebimentoPorLanCcPessoaBO.IcSincronizando = True
				RecebimentoPorLanCcPessoaBO.DefinirBDados(LocalBDados)
				RecebimentoPorLanCcPessoaBO._salvar()
			End If

			' EXCLUI A SINCRONIZAÇÃO
			Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)


			' INFORMA SUCESSO NA ATUALIZAÇÃO
			Return True

		Catch ex As Exception
			RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela RecebimentoPorLanCcPessoa", ex.Message, AndamentoProcessamento.ErrodeSincronizacao, QtTotalDeRegistro)

			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
			If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
				ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
				Throw ex
			End If
			Return False
		End Try
	End Function

	''' <summary>
	''' Same steps and failure rules as _receberRecebimentoFiscal, for RecebivelCartao.
	''' </summary>
	Private Function _receberRecebivelCartao(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

		Dim RecebivelCartaoBO As RecebivelCartaoBO = Nothing

		Try
			Dim RecebivelCartaoBPServidor As New RecebivelCartaoBP(ServidorBDados, usuarioVO)
			Dim RecebivelCartaoBP As New RecebivelCartaoBP(LocalBDados, usuarioVO)
			RecebivelCartaoBO = New RecebivelCartaoBO(LocalBDados)

			' ATRIBUI OS VALORES
			Dim Valores() As String = SincronizacaoBO.DsChave.Split(";"c)
			' Key order is IdEmpresa;IdRecebivelCartao, e.g. "1;45" gives "1" and "45".
			Dim IdEmpresa As String = Valores(0)
			Dim IdRecebivelCartao As String = Valores(1)

			'Iniciar esta variavel antes de realizar o objetoBP.Obter Poque o Obter atha que ele já foi atualizado pela Sincronização

			RecebivelCartaoBO = RecebivelCartaoBPServidor._obter(IdEmpresa, IdRecebivelCartao)

			' MARCA QUE O REGISTRO ESTA SENDO SINCRONIZADO
			If RecebivelCartaoBO IsNot Nothing Then
				RecebivelCartaoBO.IcSincronizando = True
				RecebivelCartaoBO.DefinirBDados(LocalBDados)
				RecebivelCartaoBO._salvar()
			End If

			' EXCLUI A SINCRONIZAÇÃO
			Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)


			' INFORMA SUCESSO NA ATUALIZAÇÃO
			Return True

		Catch ex As Exception
			RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela RecebivelCartao", ex.Message, AndamentoProcessamento.ErrodeSincronizacao, QtTotalDeRegistro)

			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
			If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
				ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
				Throw ex
			End If
			Return False
		End Try
	End Function

	''' <summary>
	''' Same steps and failure rules as _receberRecebimentoFiscal, for Receita.
	''' </summary>
	Private Function _receberReceita(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

		Dim ReceitaBO As ReceitaBO = Nothing

		Try
			Dim ReceitaBPServidor As New ReceitaBP(ServidorBDados, usuarioVO)
			Dim ReceitaBP As New ReceitaBP(LocalBDados, usuarioVO)
			ReceitaBO = New ReceitaBO(LocalBDados)

			' ATRIBUI OS VALORES
			Dim Valores() As String = SincronizacaoBO.DsChave.Split(";"c)
			' Key order is IdEmpresa;IdReceita, e.g. "1;45" gives "1" and "45".
			Dim IdEmpresa As String = Valores(0)
			Dim IdReceita As String = Valores(1)

			'Iniciar esta variavel antes de realizar o objetoBP.Obter Poque o Obter atha que ele já foi atualizado pela Sincronização

			ReceitaBO = ReceitaBPServidor._obter(IdEmpresa, IdReceita)

			' MARCA QUE O REGISTRO ESTA SENDO SINCRONIZADO
			If ReceitaBO IsNot Nothing Then
				ReceitaBO.IcSincronizando = True
				ReceitaBO.DefinirBDados(LocalBDados)
				ReceitaBO._salvar()
			End If

			' EXCLUI A SINCRONIZAÇÃO
			Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)


			' INFORMA SUCESSO NA ATUALIZAÇÃO
			Return True

		Catch ex As Exception
			RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Receita", ex.Message, AndamentoProcessamento.ErrodeSincronizacao, QtTotalDeRegistro)

			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
			If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
				ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
				Throw ex
			End If
			Return False
		End Try
	End Function

	''' <summary>
	''' Same steps and failure rules as _receberRecebimentoFiscal, for ReducaoZ, except that the
	''' save takes an argument.
	''' </summary>
	Private Function _receberReducaoZ(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

		Dim ReducaoZBO As ReducaoZBO = Nothing

		Try
			Dim ReducaoZBPServidor As New ReducaoZBP(ServidorBDados, usuarioVO)
			Dim ReducaoZBP As New ReducaoZBP(LocalBDados, usuarioVO)
			ReducaoZBO = New ReducaoZBO(LocalBDados)

			' ATRIBUI OS VALORES
			Dim Valores() As String = SincronizacaoBO.DsChave.Split(";"c)
			' Key order is NuTerminal;DtMovimento;CdTipoEcf. The date stays as raw text and
			' goes to _obter unchanged.
			Dim NuTerminal As String = Valores(0)
			Dim DtMovimento As String = Valores(1)
			Dim CdTipoEcf As String = Valores(2)

			'Iniciar esta variavel antes de realizar o objetoBP.Obter Poque o Obter atha que ele já foi atualizado pela Sincronização

			ReducaoZBO = ReducaoZBPServidor._obter(NuTerminal, DtMovimento, CdTipoEcf)

			' MARCA QUE O REGISTRO ESTA SENDO SINCRONIZADO
			If ReducaoZBO IsNot Nothing Then
				ReducaoZBO.IcSincronizando = True
				ReducaoZBO.DefinirBDados(LocalBDados)
				' Only this record type passes an argument to _salvar. The other methods call
				' it with none.
				ReducaoZBO._salvar(False)
			End If

			' EXCLUI A SINCRONIZAÇÃO
			Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)


			' INFORMA SUCESSO NA ATUALIZAÇÃO
			Return True

		Catch ex As Exception
			RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ReducaoZ", ex.Message, AndamentoProcessamento.ErrodeSincronizacao, QtTotalDeRegistro)

			LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
			If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
				ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
				Throw ex
			End If
			Return False
		End Try
	End Function

End Class
