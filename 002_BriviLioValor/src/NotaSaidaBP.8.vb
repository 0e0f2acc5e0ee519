' Batch operations on outgoing invoices, each run over the shared BDados connection, which every
' public method opens at the start and closes in Finally. Two loops read pending NFCe records
' through _consultar and handle each one by its status at Sefaz: sending it, saving it offline,
' voiding the number or cancelling it. Per-note failures are logged and the loop moves on. The
' other loops reload each NotaFiscalVO into one reused NotaSaidaBO and then email it, print its
' DANFE PDF, open that PDF or download its XML. The NFCe printing methods first find the XML
' locally and call BaixarXml when it is missing.
Imports System.Transactions
Imports BriviLio.Valor.Comum

Imports BdDLL = BriviLio.Valor.Comum.BancoDeDados
Imports System.IO
Imports Npgsql
Imports System.Drawing.Printing
Imports settings = System.Drawing.Printing.PrinterSettings
Imports BoletoNet
Imports NReco.PdfGenerator
Imports System.Net.Mail
Partial Public Class NotaSaidaBP


#Region "Metodos Públicos"


#Region "Nota Fiscal de Saida"


	''' <summary>
	''' Enviar Notas Fiscais OffLine Para Sefaz
	''' </summary>
	Public Function EnviarNotaFiscalPendenteDeEnvioParaSefaz(Optional ByVal NoTop As Integer = Nothing) As Boolean

		Dim NotasFiscaisDeSaida As New List(Of NotaSaidaBO)
		Dim enviouParaSefazEmContingenciaOffLine As Boolean = True
		Dim EnviouParaSefaz As Boolean = True
		Dim DtHoraParaEnviarParaSefaz As DateTime = Nothing
		Dim IndiceAtualProcessado As Integer = 0
		' A zero setting means none is configured, because Nothing on an Integer is 0; the run
		' then uses 50 seconds as its limit.
		Dim TempoSefazOffLine As Integer = _ComputadorBP().ObterTempoParaEntrarOffLine(Contexto.CdPessoaUsuaria, My.Computer.Name, Computador.ObterNumeroDoSerieHd("C"))
		If TempoSefazOffLine = Nothing Then
			TempoSefazOffLine = 50
		End If
		Try
			BDados.AbrirConexao()

			If _ComputadorBP().VerificarSeComputadorVaiFazerNotaOnLineOuOffLine(Contexto.CdPessoaUsuaria, My.Computer.Name, Computador.ObterNumeroDoSerieHd("C"), Now) Then

				' Only notes in status PendenteDeEnvioSefaz are read, and at most NoTop of them;
				' the other arguments are neutral filter values.
				NotasFiscaisDeSaida = _consultar(Contexto.CdPessoaUsuaria, 104, 0, String.Empty, String.Empty, DateTime.MinValue, DateTime.MinValue, Enumerador.StatusNFE.PendenteDeEnvioSefaz, String.Empty, String.Empty, True, False, False, -1, String.Empty, String.Empty, 0, 0, NoTop)

				For Each NotaDeSaida As NotaSaidaBO In NotasFiscaisDeSaida
					' This inner Try stops one bad note from ending the batch: parse errors, a
					' short key or the hosted-database exception are logged and the next note is
					' taken.
					Try

						IndiceAtualProcessado += 1
						' Andamento reports a 1-based position against the total, for example 3 of
						' 10, so a caller can draw progress.
						RaiseEvent Andamento(IndiceAtualProcessado, NotasFiscaisDeSaida.Count)
						RaiseEvent ProcessandoNotaDeSaida()

						If NotaDeSaida.CdTipoNF = Enumerador.TipoNF.NFCeEmissaoPropria Then
							' The exception thrown here for these two instance strings is caught
							' by the per-note handler, so the note is only logged and skipped.
							If Contexto.DsInstanciaBancoDeDados = "DATA SOURCE=203.0.113.10,1500" OrElse Contexto.DsInstanciaBancoDeDados = "DATA SOURCE=203.0.113.11,1500" Then
								Throw New Exception("Não é permitido enviar NFCe pelo Banco Hospedado")
							End If
							'Só insere em contigenecia se tiver net
							If Computador.ExisteConexaoInternet() Then
								' A note that already has a key is first checked at Sefaz by that
								' key, so it is not sent blindly a second time.
								If NotaDeSaida.DsChaveNfe <> Nothing Then
									Dim retornoSefazPorChave As String = NotaDeSaida._verificarStatusDaNFNoSefaz(NotaDeSaida.DsChaveNfe)
									' The reply is split on "*" and only its first field is read
									' as an integer code; a non-numeric field makes Integer.Parse
									' throw into the per-note handler.
									Dim codigoERetorno As String() = retornoSefazPorChave.Split("*"c)
									' Codes 205 and 206 do nothing, and any code other than 217
									' also leaves the note untouched in this run.
									If Integer.Parse(codigoERetorno(0)) = 205 Then
										''O que vai ser feito não sei
									ElseIf Integer.Parse(codigoERetorno(0)) = 206 Then
									ElseIf Integer.Parse(codigoERetorno(0)) = 217 Then
										' Under code 217, the character at index 34 of the key
										' picks the offline send path; a key shorter than 35
										' characters throws and the note is skipped.
										If NotaDeSaida.DsChaveNfe.Substring(34, 1) = "9" Then
											DtHoraParaEnviarParaSefaz = Now
											EnviouParaSefaz = NotaDeSaida._enviarParaSefazOffLine(NotaDeSaida.DsChaveNfe, NotaDeSaida.NoStatusNFe)
										ElseIf NotaDeSaida.DsMotivoRejeicao <> String.Empty AndAlso NotaDeSaida.DsMotivoRejeicao.IndexOf("704") > -1 Then
											' As for a note without a key, a stored rejection
											' text holding "704" saves the receipt offline again.
											NotaDeSaida._salvarNFCeOffLine()
										Else
											DtHoraParaEnviarParaSefaz = Now
											EnviouParaSefaz = NotaDeSaida._enviarParaSefaz(False)
										End If
									End If
								Else
									' A note without a key follows the same rule as the keyed case
									' above: a "704" rejection text saves it offline, otherwise it
									' is sent online.
									If NotaDeSaida.DsMotivoRejeicao <> String.Empty AndAlso NotaDeSaida.DsMotivoRejeicao.IndexOf("704") > -1 Then
										NotaDeSaida._salvarNFCeOffLine()
									Else
										DtHoraParaEnviarParaSefaz = Now
										EnviouParaSefaz = NotaDeSaida._enviarParaSefaz(False)
									End If

								End If
							End If

							' The result is sticky: once any send returns False the method returns
							' False, even if later notes succeed. EnviouParaSefaz is not reset per
							' note, so a note that sends nothing keeps the previous value.
							If EnviouParaSefaz = False Then
								enviouParaSefazEmContingenciaOffLine = EnviouParaSefaz
							End If

							' Before any send in this run, the start time is still
							' DateTime.MinValue, so the limit is only checked after a send.
							If DtHoraParaEnviarParaSefaz <> DateTime.MinValue AndAlso DateDiff(DateInterval.Second, DtHoraParaEnviarParaSefaz, Now) > TempoSefazOffLine Then
								Exit For
							End If

						End If

						' The one-second pause between notes counts toward the elapsed time
						' checked for the next note.
						System.Threading.Thread.Sleep(1000)
					Catch ex As Exception
						BriviLio.Valor.Comum.Log.LogErros.Escrever(My.Application.Log, ex, TraceEventType.Error, Contexto.IdClienteBD)
					End Try
				Next

			End If

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
		Return enviouParaSefazEmContingenciaOffLine
	End Function

	''' <summary>
	''' Cancelar Notas que foram feitas como Nfce por engano, mas estavam de 
	''' </summary>
	Public Function CancelarNotaPorSubstituicao(Optional ByVal NoTop As Integer = Nothing) As Boolean

		Dim NotasFiscaisDeSaida As New List(Of NotaSaidaBO)
		Dim enviouParaSefazEmContingenciaOffLine As Boolean = True
		Dim EnviouParaSefaz As Boolean = True
		Dim DtHoraParaEnviarParaSefaz As DateTime = Nothing
		Dim IndiceAtualProcessado As Integer

		Try
			BDados.AbrirConexao()

			If _ComputadorBP().VerificarSeComputadorVaiFazerNotaOnLineOuOffLine(Contexto.CdPessoaUsuaria, My.Computer.Name, Computador.ObterNumeroDoSerieHd("C"), Now) Then

				' The selection matches the sending loop, except that it reads notes in status
				' CanceladaPorSubstituicao and the flag before the last three numeric arguments is
				' False here.
				NotasFiscaisDeSaida = _consultar(Contexto.CdPessoaUsuaria, 104, 0, String.Empty, String.Empty, DateTime.MinValue, DateTime.MinValue, Enumerador.StatusNFE.CanceladaPorSubstituicao, String.Empty, String.Empty, False, False, False, -1, String.Empty, String.Empty, 0, 0, NoTop)

				For Each NotaDeSaida As NotaSaidaBO In NotasFiscaisDeSaida
					Try

						IndiceAtualProcessado += 1
						RaiseEvent Andamento(IndiceAtualProcessado, NotasFiscaisDeSaida.Count)
						RaiseEvent ProcessandoNotaDeSaida()

						If NotaDeSaida.CdTipoNF = Enumerador.TipoNF.NFCeEmissaoPropria Then
							If Contexto.DsInstanciaBancoDeDados = "DATA SOURCE=203.0.113.10,1500" OrElse Contexto.DsInstanciaBancoDeDados = "DATA SOURCE=203.0.113.11,1500" Then
								Throw New Exception("Não é permitido enviar NFCe pelo Banco Hospedado")
							End If

							If Computador.ExisteConexaoInternet() Then
								' The key is queried without a prior empty check; a failing query
								' or parse is logged by the per-note handler.
								Dim retornoSefazPorChave As String = NotaDeSaida._verificarStatusDaNFNoSefaz(NotaDeSaida.DsChaveNfe)
								Dim codigoERetorno As String() = retornoSefazPorChave.Split("*"c)
								If Integer.Parse(codigoERetorno(0)) = 205 Then
									''O que vai ser feito não sei
								ElseIf Integer.Parse(codigoERetorno(0)) = 206 Then
								ElseIf Integer.Parse(codigoERetorno(0)) = 217 Then
									DtHoraParaEnviarParaSefaz = Now
									NotaDeSaida.DsJustificativa = "Nota feita de indevidamente pelo usuario"
									EnviouParaSefaz = NotaDeSaida._inutilizarSefaz()
								Else
									'Modelo muda a forma de cancelar
									DtHoraParaEnviarParaSefaz = Now
									NotaDeSaida.DsJustificativa = "Cancelamento por Substituicao de NFCe"
									EnviouParaSefaz = NotaDeSaida._cancelarSefaz()
								End If
							End If

						End If

						' Unlike the sending loop, this check and the time limit run for every
						' note, whatever its type.
						If EnviouParaSefaz = False Then
							enviouParaSefazEmContingenciaOffLine = EnviouParaSefaz
						End If

						' The limit here is a fixed 40 seconds from the latest call to Sefaz, not
						' the per-computer setting used when sending.
						If DtHoraParaEnviarParaSefaz <> DateTime.MinValue AndAlso DateDiff(DateInterval.Second, DtHoraParaEnviarParaSefaz, Now) > 40 Then
							Exit For
						End If

						System.Threading.Thread.Sleep(1000)
					Catch ex As Exception
						BriviLio.Valor.Comum.Log.LogErros.Escrever(My.Application.Log, ex, TraceEventType.Error, Contexto.IdClienteBD)
					End Try
				Next

			End If

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
		Return enviouParaSefazEmContingenciaOffLine
	End Function
	''' <summary>
	''' Emails each note in the list and returns True whenever no exception escapes; each item must
	''' be a NotaFiscalVO or the cast throws and ends the batch.
	''' </summary>
	Public Function EnviarEmail(ByVal NoNota As ArrayList, ByVal IcEnviarEmailDoFormulario As Boolean, Optional ByVal DsEmail As String = "") As Boolean

		' One NotaSaidaBO is reused for all items; Limpar clears it before the key fields are set,
		' so no data carries over from the previous note.
		Dim _bp As New NotaSaidaBO(BDados)

		Try
			BDados.AbrirConexao()

			Dim IndiceAtualProcessado As Integer = 0

			For Each item In NoNota
				IndiceAtualProcessado += 1
				RaiseEvent Andamento(IndiceAtualProcessado, NoNota.Count)

				With _bp
					.Limpar()
					.CdPessoaUsuaria = Contexto.CdPessoaUsuaria
					.CdTipoNF = CType(item, NotaFiscalVO).CdTipoNF
					.NoNota = CType(item, NotaFiscalVO).NoNota
					' _consultar loads the full record from the user, type and number set just
					' above, and _enviarEmail then works on that loaded state.
					._consultar()

					._enviarEmail(IcEnviarEmailDoFormulario, DsEmail)
				End With


				' There is no per-item handler, so an error on one note stops the rest and goes
				' straight to the caller.
				System.Threading.Thread.Sleep(1000)
			Next

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
		Return True
	End Function
	''' <summary>
	''' Imprimir Notas Fiscais de Saida
	''' Imprime NF confome a lista passada por parametro
	''' </summary>
	Public Function ImprimirDanfe(ByVal NoNota As ArrayList) As Boolean

		Dim _bp As New NotaSaidaBO(BDados)
		' A new PrinterSettings starts on the system default printer, so every DANFE goes there.
		Dim printerSettings = New settings
		Dim PrinterName As String = printerSettings.PrinterName
		Try
			BDados.AbrirConexao()


			Dim IndiceAtualProcessado As Integer = 0
			For Each item In NoNota
				IndiceAtualProcessado += 1
				RaiseEvent Andamento(IndiceAtualProcessado, NoNota.Count)
				RaiseEvent ProcessandoNotaDeSaida()

				With _bp
					.Limpar()
					.CdPessoaUsuaria = Contexto.CdPessoaUsuaria
					.CdTipoNF = CType(item, NotaFiscalVO).CdTipoNF
					.NoNota = CType(item, NotaFiscalVO).NoNota
					._consultar()

					' A note without a key ends the whole batch with this exception, because the
					' PDF path below is built from the key.
					If .DsChaveNfe = String.Empty Then
						Throw New Exception("Não foi encontrado chave para a nota : " & .NoNota & " ,entre contato com o suporte técnico")
					End If

					._imprimirDanfe(.CdTipoNF, False, False, .NmPessoa, .NmClienteVeiculo, .NmMotorista, .NoRequisicao, .CdTipoVenda, .NmPessoaCaixa, .CdVeiculo, .NoKm, .NmObservacao)
					' The file name is the Danfe folder plus the key plus "-Nfe.pdf" or
					' "-Nfce.pdf" by type; other note types print nothing, and the Boolean from
					' PrintPDF is ignored.
					If .CdTipoNF = Enumerador.TipoNF.NFeEmissaoPropria Then
						PrintPDF(PrinterName, "A4", BriviLio.Valor.Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS + "\Danfe\" + .DsChaveNfe + "-Nfe.pdf", 1)
					ElseIf .CdTipoNF = Enumerador.TipoNF.NFCeEmissaoPropria Then
						PrintPDF(PrinterName, "A4", BriviLio.Valor.Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS + "\Danfe\" + .DsChaveNfe + "-Nfce.pdf", 1)
					End If
				End With

				System.Threading.Thread.Sleep(1000)
				RaiseEvent ProcessandoNotaDeSaida()
			Next

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
		Return True
	End Function


	''' <summary>
	''' Visualizar Danfe Da Nota de Saida
	''' </summary>
	Public Function VisualizarDanfe(ByVal NoNota As ArrayList) As Boolean

		' Same flow as ImprimirDanfe, but the PDF is handed to the shell to open in its associated
		' viewer instead of being printed.
		Dim _bp As New NotaSaidaBO(BDados)

		Try
			BDados.AbrirConexao()


			Dim IndiceAtualProcessado As Integer = 0
			For Each item In NoNota
				IndiceAtualProcessado += 1
				RaiseEvent Andamento(IndiceAtualProcessado, NoNota.Count)
				RaiseEvent ProcessandoNotaDeSaida()

				With _bp
					.Limpar()
					.CdPessoaUsuaria = Contexto.CdPessoaUsuaria
					.CdTipoNF = CType(item, NotaFiscalVO).CdTipoNF
					.NoNota = CType(item, NotaFiscalVO).NoNota
					._consultar()

					If .DsChaveNfe = String.Empty Then
						Throw New Exception("Não foi encontrado chave para a nota : " & .NoNota & " ,entre contato com o suporte técnico")
					End If

					._imprimirDanfe(.CdTipoNF, False, False, .NmPessoa, .NmClienteVeiculo, .NmMotorista, .NoRequisicao, .CdTipoVenda, .NmPessoaCaixa, .CdVeiculo, .NoKm, .NmObservacao)
					If .CdTipoNF = Enumerador.TipoNF.NFeEmissaoPropria Then
						' Process.Start on a .pdf path relies on a viewer being registered for
						' that file type on the machine.
						Process.Start(BriviLio.Valor.Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS + "\Danfe\" + .DsChaveNfe + "-Nfe.pdf")
					ElseIf .CdTipoNF = Enumerador.TipoNF.NFCeEmissaoPropria Then
						Process.Start(BriviLio.Valor.Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS + "\Danfe\" + .DsChaveNfe + "-Nfce.pdf")
					End If
				End With

				System.Threading.Thread.Sleep(1000)
				RaiseEvent ProcessandoNotaDeSaida()
			Next

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
		Return True
	End Function
	''' <summary>
	''' Finalizção: Imprissão de NFce
	''' </summary>
	Public Function PrintPDF(printer As String, paperName As String, filename As String, copies As Integer) As Boolean
		' Any failure here, from loading the PDF to the printer rejecting the job, is turned into
		' a False return instead of an exception.
		Try
			' Create a new PrinterSettings object and set properties
			Dim printerSettings = New settings()
			printerSettings.PrinterName = printer
			' CType to Int16 throws OverflowException above 32767 copies, which the Catch turns
			' into False.
			printerSettings.Copies = CType(copies, Int16)

			' Create a new PageSettings object from PrinterSettings and set margins
			' (this seems to be essential to millimeter printing)
			Dim pageSettings = New System.Drawing.Printing.PageSettings(printerSettings)
			pageSettings.Margins = New Margins(0, 0, 0, 0)

			' Find the requested paper size in the printer's settings
			' IMPORTANT: This wasn't working for PrintDocument.DefaultPageSettings.
			' In fact, PrintDocument might be completely broken in 2.0, since
			' none of the examples given in the framework documentation seem
			' to work either, whether it's to list paper sizes or to print
			' on a custom size. PrinterSettings.PaperSizes seems to work
			' correctly, however, so we'll use that to set the paper size.
			For Each item As PaperSize In printerSettings.PaperSizes
				' The first paper name that contains the text is used, so "A4" would also match a
				' longer name that includes it; with no match, the printer's default paper size
				' stays.
				If item.PaperName.Contains(paperName) Then
					pageSettings.PaperSize = item
					Exit For
				End If
			Next

			Using document = PdfiumViewer.PdfDocument.Load(filename)
				' Get a PrintDocument for the document and set properties
				Using printDocument = document.CreatePrintDocument()
					printDocument.PrinterSettings = printerSettings
					printDocument.DefaultPageSettings = pageSettings
					' StandardPrintController prints without the status dialog that PrintDocument
					' shows by default.
					printDocument.PrintController = New StandardPrintController()

					' Actually print document
					printDocument.Print()
				End Using
			End Using

			Return True
		Catch
			Return False
		End Try
	End Function
	''' <summary>
	''' Prints an NFCe receipt from its XML in the XmlDeContingencia folder. The XML is located
	''' before the connection is opened, and BaixarXml opens and closes the connection on its own.
	''' </summary>
	Public Function ImprimirDanfeNFCe(DsChaveNfe As String, NoModeloImpressora As Integer, DsPortaOuIP As String, NoNotaList As ArrayList, IcNFCeOffLine As Boolean, CdPessoaUsuaria As Integer, CdTipoNF As Integer) As Boolean

		Dim retornoDoprocessamento As Boolean = True

		Dim CaminhoDoXml As String = String.Empty
		' Order of lookup: local file, then a download of the list's notes into the same folder,
		' then an exception. With an empty key the path stays empty and printing goes on without
		' an XML.
		If File.Exists(BriviLio.Valor.Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS + "\XmlDeContingencia\" + DsChaveNfe + ".xml") Then
			CaminhoDoXml = BriviLio.Valor.Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS + "\XmlDeContingencia\" + DsChaveNfe + ".xml"
		ElseIf DsChaveNfe <> String.Empty Then
			BaixarXml(NoNotaList, BriviLio.Valor.Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS + "\XmlDeContingencia")
			If File.Exists(BriviLio.Valor.Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS + "\XmlDeContingencia\" + DsChaveNfe + ".xml") Then
				CaminhoDoXml = BriviLio.Valor.Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS + "\XmlDeContingencia\" + DsChaveNfe + ".xml"
			Else
				Throw New Exception("Não foi encontrado xml no caminho : " + BriviLio.Valor.Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS + "\XmlDeContingencia\" + DsChaveNfe + ".xml")
			End If
		End If
		Try

			BDados.AbrirConexao()

			' Only the first list item is read, late-bound, for the note number; an empty list
			' throws here.
			Dim nota As NotaSaidaBO = Obter(CdPessoaUsuaria, CdTipoNF, NoNotaList(0).NoNota)

			Dim ValorSaldoDoCredito As Decimal = 0D
			Dim SaldoSuficieteParaVenda As Boolean = False
			Dim VerificarLimite As Boolean = False

			' Only for sale type 12 is the client's credit queried, filling the balance and the
			' two flags passed to the printer; other types print with 0 and False.
			If nota.CdTipoVenda = 12 Then
				Dim msg As String = String.Empty
				_clienteBP().VerificarCredito(nota.CdPessoaUsuaria, nota.CdVeiculo, nota.CdPessoa, 0D, msg, ValorSaldoDoCredito, SaldoSuficieteParaVenda, VerificarLimite)
			End If

			Dim DanfeNfce As New BriviLio.ValorNFe.PDF.DANFENFCe

			DanfeNfce.ImprimirDanfeNFCe(BDados.Conexao, DsChaveNfe, IcNFCeOffLine, CType(NoModeloImpressora, Enumerador.ModeloImpressora),
										DsPortaOuIP, CaminhoDoXml,
										CdPessoaUsuaria,
										CdTipoNF,
										nota.NmPessoa,
										nota.CdIEstRg,
										nota.NmClienteVeiculo,
										nota.NmMotorista,
										nota.NoRequisicao,
										nota.CdTipoVenda,
										nota.NmPessoaCaixa,
										nota.CdVeiculo,
										nota.NoKm,
										ValorSaldoDoCredito,
										SaldoSuficieteParaVenda,
										VerificarLimite, nota.NmObservacao)

			' The Gatecash operation runs only after the receipt has been printed, and only when
			' the parameter is on.
			If Contexto.ParametroBO.IcUtilizaGatecash Then
				BriviLio.Valor.Comum.InterfaceGunnebo.GATECASH_Operacao("RG, recibo", "", 0)
			End If

			RaiseEvent ProcessandoNotaDeSaida()

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
		Return True
	End Function


	''' <summary>
	''' Same flow as ImprimirDanfeNFCe, but it uses the XmlOffLine folder and makes no Gatecash call
	''' afterwards.
	''' </summary>
	Public Function ImprimirNFCeOffLine(DsChaveNfe As String, NoModeloImpressora As Integer, DsPortaOuIP As String, NoNotaList As ArrayList, IcNFCeOffLine As Boolean, CdPessoaUsuaria As Integer, CdTipoNF As Integer) As Boolean

		Dim retornoDoprocessamento As Boolean = True

		Dim CaminhoDoXml As String = String.Empty
		If File.Exists(BriviLio.Valor.Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS + "\XmlOffLine\" + DsChaveNfe + ".xml") Then
			CaminhoDoXml = BriviLio.Valor.Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS + "\XmlOffLine\" + DsChaveNfe + ".xml"
		ElseIf DsChaveNfe <> String.Empty Then
			BaixarXml(NoNotaList, BriviLio.Valor.Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS + "\XmlOffLine")
			If File.Exists(BriviLio.Valor.Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS + "\XmlOffLine\" + DsChaveNfe + ".xml") Then
				CaminhoDoXml = BriviLio.Valor.Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS + "\XmlOffLine\" + DsChaveNfe + ".xml"
			Else
				Throw New Exception("Não foi encontrado xml no caminho : " + BriviLio.Valor.Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS + "\XmlOffLine\" + DsChaveNfe + ".xml")
			End If
		End If
		Try

			BDados.AbrirConexao()


			Dim nota As NotaSaidaBO = Obter(CdPessoaUsuaria, CdTipoNF, NoNotaList(0).NoNota)

			Dim ValorSaldoDoCredito As Decimal = 0D
			Dim SaldoSuficieteParaVenda As Boolean = False
			Dim VerificarLimite As Boolean = False

			If nota.CdTipoVenda = 12 Then
				Dim msg As String = String.Empty
				_clienteBP().VerificarCredito(nota.CdPessoaUsuaria, nota.CdVeiculo, nota.CdPessoa, 0D, msg, ValorSaldoDoCredito, SaldoSuficieteParaVenda, VerificarLimite)
			End If

			Dim DanfeNfce As New BriviLio.ValorNFe.PDF.DANFENFCe

			DanfeNfce.ImprimirDanfeNFCe(BDados.Conexao, DsChaveNfe, IcNFCeOffLine, CType(NoModeloImpressora, Enumerador.ModeloImpressora),
										DsPortaOuIP, CaminhoDoXml,
										CdPessoaUsuaria,
										CdTipoNF,
										nota.NmPessoa,
										nota.CdIEstRg,
										nota.NmClienteVeiculo,
										nota.NmMotorista,
										nota.NoRequisicao,
										nota.CdTipoVenda,
										nota.NmPessoaCaixa,
										nota.CdVeiculo,
										nota.NoKm,
										ValorSaldoDoCredito,
										SaldoSuficieteParaVenda,
										VerificarLimite, nota.NmObservacao)
			RaiseEvent ProcessandoNotaDeSaida()

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
		Return True
	End Function

	''' <summary>
	''' Baixa o Xml conforme a lista de nota
	''' </summary>
	''' <param name="NoNotaList"></param>
	''' <param name="DsCaminho"></param>
	Public Function BaixarXml(NoNotaList As ArrayList, DsCaminho As String, Optional NoStatusNFE As Integer = Nothing) As Boolean


		' Like the other loops, it reuses one NotaSaidaBO and clears it with Limpar for each item.
		Dim _bp As New NotaSaidaBO(BDados)
		Dim IcDestinoFolder As String = String.Empty
		Dim UltimaNotaBaixada As Boolean = True
		Dim BaixouIcionarFolder As Boolean = True

		Try

			BDados.AbrirConexao()


			' Each item's inner handler rethrows, so the first failing note stops the downloads
			' that would follow it.
			For Each item As Object In NoNotaList

				Try
					With _bp
						.Limpar()
						.CdPessoaUsuaria = Contexto.CdPessoaUsuaria
						.CdTipoNF = CType(item, NotaFiscalVO).CdTipoNF
						.NoNota = CType(item, NotaFiscalVO).NoNota
						._consultar()

						' AndAlso binds tighter than OrElse, so a set DtLimiteTransmissaoNf alone
						' is enough to download, whatever the status or key. An empty key still
						' passes IsNot Nothing.
						If .DsChaveNfe IsNot Nothing AndAlso (.NoStatusNFe = Enumerador.StatusNFE.Autorizada OrElse .NoStatusNFe = Enumerador.StatusNFE.Inutilizada OrElse .NoStatusNFe = Enumerador.StatusNFE.Cancelada OrElse .NoStatusNFe = Enumerador.StatusNFE.Denegada) OrElse .DtLimiteTransmissaoNf <> DateTime.MinValue Then
							' The optional status only picks a file name prefix: CANCELADA- or
							' DENEGADA- before the key. The default Nothing is 0 and gives the
							' plain key.xml name.
							If NoStatusNFE = Enumerador.StatusNFE.Cancelada Then
								BaixouIcionarFolder = ._baixarXml(BDados.Conexao, DsCaminho, DsCaminho & "\CANCELADA-" & .DsChaveNfe & ".xml")
							ElseIf NoStatusNFE = Enumerador.StatusNFE.Denegada Then
								BaixouIcionarFolder = ._baixarXml(BDados.Conexao, DsCaminho, DsCaminho & "\DENEGADA-" & .DsChaveNfe & ".xml")
							Else
								BaixouIcionarFolder = ._baixarXml(BDados.Conexao, DsCaminho, DsCaminho & "\" & .DsChaveNfe & ".xml")
							End If

						End If

						' As in the send loops, one False result from _baixarXml makes the whole
						' call return False. The flag also keeps its last value for notes that
						' were skipped.
						If BaixouIcionarFolder = False Then
							UltimaNotaBaixada = BaixouIcionarFolder
						End If
					End With

					System.Threading.Thread.Sleep(1000)
				Catch ex As Exception
					Throw ex
				End Try
			Next

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try

		Return UltimaNotaBaixada
	End Function


#End Region


#End Region

End Class
