' Builds SQL Server command text for the TransacaoTEF table and its links to Recebimento,
' RecebimentoNotaSaida, RecebimentoCupom, Abastecimento and VendaCartao, and returns each
' statement as a string without running it. Each method fills a fresh StringBuilder with fixed
' text. In the filter builders it also adds WHERE terms chosen from the arguments, so no state
' passes between calls. Values reach the database only through @-named parameters, which the
' caller must bind under the exact names each string uses; some strings spell them with
' underscores (@Cd_PessoaUsuaria) and others without (@CdPessoaUsuaria). Some strings are batches
' whose statements depend on each other: the identifier batch reads the counter and then
' increments it, and the cancellation batch creates, uses and drops #Venda in order.
Imports System.Text

''' <summary>
''' Holds only Shared functions and no fields, so no instance is needed to call any of them.
''' </summary>
Friend Class TransacaoTEFDALSQL


#Region " Métodos "
	''' <summary>
	''' Consulta o  Identificador
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Friend Shared Function _consultarSQLSelectIdentificador() As String
		' Two statements in one batch: the first returns the number and the second advances the
		' counter.
		Dim sql As New StringBuilder

		' Joins SequenciadorGeral to every Parametro row and appends the database number No_BD to
		' the right of the sequence as text before converting to integer. For example, sequence
		' 157 with No_BD 3 gives '157' + '3' = 1573. The joined text must fit in an integer or the
		' conversion raises an error, and with more than one Parametro row the select returns one
		' row per Parametro row.
		sql.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
		sql.AppendLine("FROM    SequenciadorGeral, Parametro  ")
		' Only the No_TransacaoTEF counter row is read; if that row is absent the select returns
		' nothing and the update below changes nothing.
		sql.AppendLine("WHERE  Nm_Atributo = 'No_TransacaoTEF'")

		' The increment runs after the select in the same batch, so the caller gets the value
		' before it was advanced and the next call gets the following one. Running the select
		' without this update would hand out the same number again.
		sql.AppendLine("UPDATE SequenciadorGeral ")
		sql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
		sql.AppendLine("WHERE  Nm_Atributo = 'No_TransacaoTEF'")

		Return sql.ToString
	End Function

	''' <summary>
	''' Retorna o SQL Select para consultar uma lista de Transações TEF
	''' </summary>
	''' <param name="CdPessoaUsuaria"></param>
	''' <param name="NoBinCartao"></param>
	''' <param name="NoTransacaoTEF"></param>
	''' <param name="VlTransacao"></param>
	''' <param name="NoAndamentoTransacaoTEF"></param>
	''' <returns></returns>
	''' <remarks>
	''' Data: 30/01/2014
	''' </remarks>
	Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Int32 = 0,
															 Optional ByVal NoBinCartao As Int32 = 0,
															 Optional ByVal NoTransacaoTEF As Int32 = 0,
															 Optional ByVal VlTransacao As Decimal = 0,
															 Optional ByVal NoAndamentoTransacaoTEF As Int32 = 0,
															 Optional ByVal IcTransacaoTEFDeCancelamentoIsNULL As Boolean = False,
															 Optional ByVal IcTop5 As Boolean = False) As String

		'DECLARAÇÃO DE VARIÁVEIS
		Dim sql As New StringBuilder
		' Records whether WHERE has been written yet, so the first active filter opens the clause
		' and each later filter is joined with And.
		Dim blnExisteWhere As Boolean

		'CORPO DA FUNÇÃO
		sql.AppendLine("SELECT ")

		' Top 5 caps the result at five rows; this query has no ORDER BY, so the server decides
		' which five are returned.
		If IcTop5 = True Then
			sql.AppendLine("       Top 5")
		End If

		' The same column list, in the same order, is repeated in _obterSQLSelect and
		' _consultarTransacaoTEFDePreAbastecimentoSQL, so a column added here has to be added
		' there as well to keep the result shapes equal.
		sql.AppendLine("       TransacaoTEF.Cd_PessoaUsuaria,")
		sql.AppendLine("       TransacaoTEF.Dt_Transacao,")
		sql.AppendLine("       TransacaoTEF.Hr_TransacaoHost,")
		sql.AppendLine("       TransacaoTEF.Hr_TransacaoLocal,")
		sql.AppendLine("       TransacaoTEF.Ic_ConciliadoComExtratoEletronicoCartao,")
		sql.AppendLine("       TransacaoTEF.Ic_Sincronizado,")
		sql.AppendLine("       TransacaoTEF.Nm_Bandeira,")
		sql.AppendLine("       TransacaoTEF.Nm_Rede,")
		sql.AppendLine("       TransacaoTEF.No_BDFezAtualizacao,")
		sql.AppendLine("       TransacaoTEF.No_BinCartao,")
		sql.AppendLine("       TransacaoTEF.No_OrigemTransacao,")
		sql.AppendLine("       TransacaoTEF.No_Recebimento,")
		sql.AppendLine("       TransacaoTEF.No_TipoParcelamento,")
		sql.AppendLine("       TransacaoTEF.No_TipoTransacao,")
		sql.AppendLine("       TransacaoTEF.No_Transacao,")
		sql.AppendLine("       TransacaoTEF.No_TransacaoCancelada,")
		sql.AppendLine("       TransacaoTEF.No_TransacaoTEF,")
		sql.AppendLine("       TransacaoTEF.No_TransacaoTEFDeCancelamento,")
		sql.AppendLine("       TransacaoTEF.Qt_Parcelas,")
		sql.AppendLine("       TransacaoTEF.Vl_Desconto,")
		sql.AppendLine("       TransacaoTEF.Vl_Transacao,")
		sql.AppendLine("       TransacaoTEF.Vl_Troco,")
		sql.AppendLine("       TransacaoTEF.No_BinCartao2,")
		sql.AppendLine("       TransacaoTEF.No_Identificacao,")
		sql.AppendLine("       TransacaoTEF.No_AndamentoTransacaoTEF,")
		sql.AppendLine("       TransacaoTEF.Nm_Portador,")
		sql.AppendLine("       TransacaoTEF.Ds_Autorizacao,")
		sql.AppendLine("       TransacaoTEF.Cd_Abastecimento,")
		sql.AppendLine("       TransacaoTEF.Ds_MensagemOperador,")
		sql.AppendLine("       TransacaoTEF.Ds_ImpressaoVia1,")
		sql.AppendLine("       TransacaoTEF.Ds_ImpressaoVia2,")
		sql.AppendLine("       TransacaoTEF.Cd_TipoNF,")
		sql.AppendLine("       TransacaoTEF.No_Nota,")
		sql.AppendLine("       TransacaoTEF.Cd_ContaAReceber,")
		sql.AppendLine("       TransacaoTEF.Cd_Caixa,")
		sql.AppendLine("       TransacaoTEF.Ic_PreRecebimento,")
		sql.AppendLine("       TransacaoTEF.Cd_BandeiraSitef,")
		' BINARY_CHECKSUM(*) folds every column of the TransacaoTEF row into one integer, returned
		' as No_CheckSum. It changes when column values change, though two different rows can
		' share a value.
		sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		sql.AppendLine("FROM   TransacaoTEF")

		'CONTROLE DE TERMOS DO WHERE
		blnExisteWhere = False

		'--CdPessoaUsuaria
		If CdPessoaUsuaria <> 0 Then
			' Zero means no filter for every numeric argument, so a real value of 0 cannot be
			' searched for. With all arguments at their defaults no WHERE is written and every row
			' is selected. Example: CdPessoaUsuaria 5 and VlTransacao 10.5 give 'WHERE
			' Cd_PessoaUsuaria=@CdPessoaUsuaria And Vl_Transacao =@VlTransacao'.
			If blnExisteWhere = False Then
				sql.AppendLine("WHERE    ")
				blnExisteWhere = True
			Else
				sql.AppendLine("         And ")
			End If

			' Parameter names in this method have no underscores, unlike the insert, update and
			' delete strings, and the caller must bind one for each filter actually written.
			sql.AppendLine("TransacaoTEF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If

		'--NoBinCartao
		If NoBinCartao <> 0 Then
			If blnExisteWhere = False Then
				sql.AppendLine("WHERE    ")
				blnExisteWhere = True
			Else
				sql.AppendLine("         And ")
			End If

			sql.AppendLine("TransacaoTEF.No_BinCartao=@NoBinCartao")
		End If

		'--NoTransacaoTEF
		If NoTransacaoTEF <> 0 Then
			If blnExisteWhere = False Then
				sql.AppendLine("WHERE    ")
				blnExisteWhere = True
			Else
				sql.AppendLine("         And ")
			End If

			sql.AppendLine("TransacaoTEF.No_TransacaoTEF=@NoTransacaoTEF")
		End If

		'--VlTransacao
		If VlTransacao <> 0 Then
			If blnExisteWhere = False Then
				sql.AppendLine("WHERE    ")
				blnExisteWhere = True
			Else
				sql.AppendLine("         And ")
			End If

			' The amount is compared by equality, so only a transaction with exactly this value
			' matches.
			sql.AppendLine("TransacaoTEF.Vl_Transacao =@VlTransacao")
		End If

		'--NoAndamentoTransacaoTEF
		If NoAndamentoTransacaoTEF <> 0 Then
			If blnExisteWhere = False Then
				sql.AppendLine("WHERE    ")
				blnExisteWhere = True
			Else
				sql.AppendLine("         And ")
			End If

			' Only one status value can be asked for here, unlike the fixed 11-or-12 tests in the
			' queries further down.
			sql.AppendLine("TransacaoTEF.No_AndamentoTransacaoTEF =@NoAndamentoTransacaoTEF")
		End If

		'--IcTransacaoTEFDeCancelamentoIsNULL
		If IcTransacaoTEFDeCancelamentoIsNULL = True Then
			If blnExisteWhere = False Then
				sql.AppendLine("WHERE    ")
				blnExisteWhere = True
			Else
				sql.AppendLine("         And ")
			End If

			' IsNull maps a missing cancelling transaction to 0, so both NULL and 0 count as not
			' cancelled. This term needs no bound parameter.
			sql.AppendLine("IsNull(TransacaoTEF.No_TransacaoTEFDeCancelamento,0) = 0 ")
		End If

		Return sql.ToString
	End Function

	''' <summary>
	''' Uses the same column list and the same zero-means-absent rule as the list query, with only
	''' the two key columns as filters; with both at zero the whole table is returned. The ByRef
	''' arguments are only read.
	''' </summary>
	Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32,
														ByRef NoTransacaoTEF As Int32) As String


		'DECLARAÇÃO DE VARIÁVEIS
		Dim sql As New StringBuilder
		Dim blnExisteWhere As Boolean

		'CORPO DA FUNÇÃO
		sql.AppendLine("SELECT ")
		sql.AppendLine("       TransacaoTEF.Cd_PessoaUsuaria,")
		sql.AppendLine("       TransacaoTEF.Dt_Transacao,")
		sql.AppendLine("       TransacaoTEF.Hr_TransacaoHost,")
		sql.AppendLine("       TransacaoTEF.Hr_TransacaoLocal,")
		sql.AppendLine("       TransacaoTEF.Ic_ConciliadoComExtratoEletronicoCartao,")
		sql.AppendLine("       TransacaoTEF.Ic_Sincronizado,")
		sql.AppendLine("       TransacaoTEF.Nm_Bandeira,")
		sql.AppendLine("       TransacaoTEF.Nm_Rede,")
		sql.AppendLine("       TransacaoTEF.No_BDFezAtualizacao,")
		sql.AppendLine("       TransacaoTEF.No_BinCartao,")
		sql.AppendLine("       TransacaoTEF.No_OrigemTransacao,")
		sql.AppendLine("       TransacaoTEF.No_Recebimento,")
		sql.AppendLine("       TransacaoTEF.No_TipoParcelamento,")
		sql.AppendLine("       TransacaoTEF.No_TipoTransacao,")
		sql.AppendLine("       TransacaoTEF.No_Transacao,")
		sql.AppendLine("       TransacaoTEF.No_TransacaoCancelada,")
		sql.AppendLine("       TransacaoTEF.No_TransacaoTEF,")
		sql.AppendLine("       TransacaoTEF.No_TransacaoTEFDeCancelamento,")
		sql.AppendLine("       TransacaoTEF.Qt_Parcelas,")
		sql.AppendLine("       TransacaoTEF.Vl_Desconto,")
		sql.AppendLine("       TransacaoTEF.Vl_Transacao,")
		sql.AppendLine("       TransacaoTEF.Vl_Troco,")
		sql.AppendLine("       TransacaoTEF.No_BinCartao2,")
		sql.AppendLine("       TransacaoTEF.No_Identificacao,")
		sql.AppendLine("       TransacaoTEF.No_AndamentoTransacaoTEF,")
		sql.AppendLine("       TransacaoTEF.Nm_Portador,")
		sql.AppendLine("       TransacaoTEF.Ds_Autorizacao,")
		sql.AppendLine("       TransacaoTEF.Cd_Abastecimento,")
		sql.AppendLine("       TransacaoTEF.Ds_MensagemOperador,")
		sql.AppendLine("       TransacaoTEF.Ds_ImpressaoVia1,")
		sql.AppendLine("       TransacaoTEF.Ds_ImpressaoVia2,")
		sql.AppendLine("       TransacaoTEF.Cd_TipoNF,")
		sql.AppendLine("       TransacaoTEF.No_Nota,")
		sql.AppendLine("       TransacaoTEF.Cd_ContaAReceber,")
		sql.AppendLine("       TransacaoTEF.Cd_Caixa,")
		sql.AppendLine("       TransacaoTEF.Ic_PreRecebimento,")
		sql.AppendLine("       TransacaoTEF.Cd_BandeiraSitef,")
		sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		sql.AppendLine("FROM   TransacaoTEF")

		'CONTROLE DE TERMOS DO WHERE
		blnExisteWhere = False

		'CdPessoaUsuaria
		If CdPessoaUsuaria <> 0 Then
			If blnExisteWhere = False Then
				sql.AppendLine("WHERE    ")
				blnExisteWhere = True
			Else
				sql.AppendLine("         And ")
			End If

			sql.AppendLine("TransacaoTEF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If

		'NoTransacaoTEF
		If NoTransacaoTEF <> 0 Then
			If blnExisteWhere = False Then
				sql.AppendLine("WHERE    ")
				blnExisteWhere = True
			Else
				sql.AppendLine("         And ")
			End If

			' With both keys given, this selects by the same Cd_PessoaUsuaria and No_TransacaoTEF
			' pair that the update and delete strings use.
			sql.AppendLine("TransacaoTEF.No_TransacaoTEF=@NoTransacaoTEF")
		End If

		Return sql.ToString
	End Function

	''' <summary>
	''' Lists pre-receipt transactions for one company and cashier that are still in status 11 or 12
	''' and not yet attached to any fuel record, invoice or coupon.
	''' </summary>
	Friend Shared Function _consultarTransacaoTEFDePreAbastecimentoSQL() As String

		'DECLARAÇÃO DE VARIÁVEIS
		Dim sql As New StringBuilder

		'CORPO DA FUNÇÃO
		sql.AppendLine("SELECT")
		sql.AppendLine("       TransacaoTEF.Cd_PessoaUsuaria,")
		sql.AppendLine("       TransacaoTEF.Dt_Transacao,")
		sql.AppendLine("       TransacaoTEF.Hr_TransacaoHost,")
		sql.AppendLine("       TransacaoTEF.Hr_TransacaoLocal,")
		sql.AppendLine("       TransacaoTEF.Ic_ConciliadoComExtratoEletronicoCartao,")
		sql.AppendLine("       TransacaoTEF.Ic_Sincronizado,")
		sql.AppendLine("       TransacaoTEF.Nm_Bandeira,")
		sql.AppendLine("       TransacaoTEF.Nm_Rede,")
		sql.AppendLine("       TransacaoTEF.No_BDFezAtualizacao,")
		sql.AppendLine("       TransacaoTEF.No_BinCartao,")
		sql.AppendLine("       TransacaoTEF.No_OrigemTransacao,")
		sql.AppendLine("       TransacaoTEF.No_Recebimento,")
		sql.AppendLine("       TransacaoTEF.No_TipoParcelamento,")
		sql.AppendLine("       TransacaoTEF.No_TipoTransacao,")
		sql.AppendLine("       TransacaoTEF.No_Transacao,")
		sql.AppendLine("       TransacaoTEF.No_TransacaoCancelada,")
		sql.AppendLine("       TransacaoTEF.No_TransacaoTEF,")
		sql.AppendLine("       TransacaoTEF.No_TransacaoTEFDeCancelamento,")
		sql.AppendLine("       TransacaoTEF.Qt_Parcelas,")
		sql.AppendLine("       TransacaoTEF.Vl_Desconto,")
		sql.AppendLine("       TransacaoTEF.Vl_Transacao,")
		sql.AppendLine("       TransacaoTEF.Vl_Troco,")
		sql.AppendLine("       TransacaoTEF.No_BinCartao2,")
		sql.AppendLine("       TransacaoTEF.No_Identificacao,")
		sql.AppendLine("       TransacaoTEF.No_AndamentoTransacaoTEF,")
		sql.AppendLine("       TransacaoTEF.Nm_Portador,")
		sql.AppendLine("       TransacaoTEF.Ds_Autorizacao,")
		sql.AppendLine("       TransacaoTEF.Cd_Abastecimento,")
		sql.AppendLine("       TransacaoTEF.Ds_MensagemOperador,")
		sql.AppendLine("       TransacaoTEF.Ds_ImpressaoVia1,")
		sql.AppendLine("       TransacaoTEF.Ds_ImpressaoVia2,")
		sql.AppendLine("       TransacaoTEF.Cd_TipoNF,")
		sql.AppendLine("       TransacaoTEF.No_Nota,")
		sql.AppendLine("       TransacaoTEF.Cd_ContaAReceber,")
		sql.AppendLine("       TransacaoTEF.Cd_Caixa,")
		sql.AppendLine("       TransacaoTEF.Ic_PreRecebimento,")
		sql.AppendLine("       TransacaoTEF.Cd_BandeiraSitef,")
		sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		sql.AppendLine("FROM   TransacaoTEF")
		' The INNER JOIN keeps only transactions whose receipt exists in Recebimento. The three
		' LEFT JOINs are paired with IS NULL tests below, so they act as "has no matching row"
		' checks rather than adding columns.
		sql.AppendLine("       INNER JOIN Recebimento On Recebimento.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria")
		sql.AppendLine("	                          And Recebimento.No_Recebimento = TransacaoTEF.No_Recebimento")
		sql.AppendLine("       LEFT JOIN RecebimentoNotaSaida On RecebimentoNotaSaida.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria")
		sql.AppendLine("                                     And RecebimentoNotaSaida.No_Recebimento = TransacaoTEF.No_Recebimento")
		sql.AppendLine("       LEFT JOIN RecebimentoCupom On RecebimentoCupom.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria")
		sql.AppendLine("                                 And RecebimentoCupom.No_Recebimento = TransacaoTEF.No_Recebimento")
		sql.AppendLine("       LEFT JOIN Abastecimento On Abastecimento.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria")
		sql.AppendLine("                              And Abastecimento.No_Recebimento = TransacaoTEF.No_Recebimento")
		' Needs @CdPessoaUsuaria and @CdCaixa. The cashier test is on Recebimento.Cd_Caixa, not on
		' the transaction's own Cd_Caixa.
		sql.AppendLine("Where  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
		sql.AppendLine("       And Recebimento.Cd_Caixa = @CdCaixa")
		' A row qualifies only when it has no fuel code, invoice type or invoice number of its
		' own, and its receipt has no RecebimentoNotaSaida, RecebimentoCupom or Abastecimento row.
		sql.AppendLine("       And TransacaoTEF.Cd_Abastecimento Is NULL")
		sql.AppendLine("       And TransacaoTEF.Cd_TipoNF Is NULL")
		sql.AppendLine("       And TransacaoTEF.No_Nota Is NULL")
		sql.AppendLine("       And RecebimentoNotaSaida.No_Recebimento Is NULL")
		sql.AppendLine("       And RecebimentoCupom.No_Recebimento Is NULL")
		sql.AppendLine("       And Abastecimento.No_Recebimento Is NULL")
		' IsNull turns a NULL flag into 0, so only rows explicitly flagged 1 pass.
		sql.AppendLine("       And IsNull(TransacaoTEF.Ic_PreRecebimento,0) = 1")
		' Append instead of AppendLine keeps both pieces on one line, with the leading spaces
		' separating the tokens. This produces '(... =11 Or ... =12)', with the status numbers
		' written as literals and the closing parenthesis added last.
		sql.Append("           And (TransacaoTEF.No_AndamentoTransacaoTEF =").Append(11)
		sql.Append("                Or TransacaoTEF.No_AndamentoTransacaoTEF =").Append(12).Append(")")

		Return sql.ToString
	End Function

	''' <summary>
	''' Retorna o SQL Select para consultar uma Transação TEF
	''' </summary>
	''' <param name="CdPessoaUsuaria"></param>
	''' <param name="NoTransacaoTEF"></param>
	''' <returns></returns>
	''' <remarks>
	''' Data: 30/01/2014
	''' </remarks>
	Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32,
														ByRef NoTransacaoTEF As Int32) As String


		'DECLARAÇÃO DE VARIÁVEIS
		Dim sql As New StringBuilder
		Dim blnExisteWhere As Boolean

		'CORPO DA FUNÇÃO
		sql.AppendLine("SELECT ")
		sql.AppendLine("       TransacaoTEF.Cd_PessoaUsuaria,")
		sql.AppendLine("       TransacaoTEF.Dt_Transacao,")
		sql.AppendLine("       TransacaoTEF.Hr_TransacaoHost,")
		sql.AppendLine("       TransacaoTEF.Hr_TransacaoLocal,")
		sql.AppendLine("       TransacaoTEF.Ic_ConciliadoComExtratoEletronicoCartao,")
		sql.AppendLine("       TransacaoTEF.Ic_Sincronizado,")
		sql.AppendLine("       TransacaoTEF.Nm_Bandeira,")
		sql.AppendLine("       TransacaoTEF.Nm_Rede,")
		sql.AppendLine("       TransacaoTEF.No_BDFezAtualizacao,")
		sql.AppendLine("       TransacaoTEF.No_BinCartao,")
		sql.AppendLine("       TransacaoTEF.No_OrigemTransacao,")
		sql.AppendLine("       TransacaoTEF.No_Recebimento,")
		sql.AppendLine("       TransacaoTEF.No_TipoParcelamento,")
		sql.AppendLine("       TransacaoTEF.No_TipoTransacao,")
		sql.AppendLine("       TransacaoTEF.No_Transacao,")
		sql.AppendLine("       TransacaoTEF.No_TransacaoCancelada,")
		sql.AppendLine("       TransacaoTEF.No_TransacaoTEF,")
		sql.AppendLine("       TransacaoTEF.No_TransacaoTEFDeCancelamento,")
		sql.AppendLine("       TransacaoTEF.Qt_Parcelas,")
		sql.AppendLine("       TransacaoTEF.Vl_Desconto,")
		sql.AppendLine("       TransacaoTEF.Vl_Transacao,")
		sql.AppendLine("       TransacaoTEF.Vl_Troco,")
		sql.AppendLine("       TransacaoTEF.No_BinCartao2,")
		sql.AppendLine("       TransacaoTEF.No_Identificacao,")
		sql.AppendLine("       TransacaoTEF.No_AndamentoTransacaoTEF,")
		sql.AppendLine("       TransacaoTEF.Nm_Portador,")
		sql.AppendLine("       TransacaoTEF.Ds_Autorizacao,")
		sql.AppendLine("       TransacaoTEF.Cd_Abastecimento,")
		sql.AppendLine("       TransacaoTEF.Ds_MensagemOperador,")
		sql.AppendLine("       TransacaoTEF.Ds_ImpressaoVia1,")
		sql.AppendLine("       TransacaoTEF.Ds_ImpressaoVia2,")
		sql.AppendLine("       TransacaoTEF.Cd_TipoNF,")
		sql.AppendLine("       TransacaoTEF.No_Nota,")
		sql.AppendLine("       TransacaoTEF.Cd_ContaAReceber,")
		sql.AppendLine("       TransacaoTEF.Cd_Caixa,")
		sql.AppendLine("       TransacaoTEF.Ic_PreRecebimento,")
		' This select returns no checksum column, unlike the other full selects.
		sql.AppendLine("       TransacaoTEF.Cd_BandeiraSitef")
		sql.AppendLine("FROM   TransacaoTEF")

		'CONTROLE DE TERMOS DO WHERE
		blnExisteWhere = False

		'CdPessoaUsuaria
		If CdPessoaUsuaria <> Nothing Then
			' Nothing for an Int32 is 0, so the company filter follows the same zero-means-absent
			' rule as elsewhere.
			If blnExisteWhere = False Then
				sql.AppendLine("WHERE    ")
				blnExisteWhere = True
			Else
				sql.AppendLine("         And ")
			End If

			sql.AppendLine("TransacaoTEF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If

		'NoTransacaoTEF
		If NoTransacaoTEF <> -1 Then
			' Here the transaction filter is skipped only for -1. A NoTransacaoTEF of 0 still adds
			' the condition and looks for a row numbered 0 instead of widening the search.
			If blnExisteWhere = False Then
				sql.AppendLine("WHERE    ")
				blnExisteWhere = True
			Else
				sql.AppendLine("         And ")
			End If

			sql.AppendLine("TransacaoTEF.No_TransacaoTEF=@NoTransacaoTEF")
		End If

		Return sql.ToString
	End Function

	''' <summary>
	''' Retorna o SQL Select para consultar apenas o NoCheckSum da tabela TransacaoTEF
	''' </summary>
	''' <param name="CdPessoaUsuaria"></param>
	''' <param name="NoTransacaoTEF"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32,
																	 ByRef NoTransacaoTEF As Int32) As String

		'DECLARAÇÃO DE VARIÁVEIS
		Dim sql As New StringBuilder
		Dim blnExisteWhere As Boolean

		'CORPO DA FUNÇÃO
		sql.AppendLine("SELECT ")
		' Computes BINARY_CHECKSUM over all table columns exactly as the full selects compute
		' No_CheckSum, so for the same row the two values are comparable.
		sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		sql.AppendLine("FROM   TransacaoTEF")

		'CONTROLE DE TERMOS DO WHERE
		blnExisteWhere = False

		'CdPessoaUsuaria
		If CdPessoaUsuaria <> Nothing Then
			If blnExisteWhere = False Then
				sql.AppendLine("WHERE    ")
				blnExisteWhere = True
			Else
				sql.AppendLine("         And ")
			End If

			sql.AppendLine("TransacaoTEF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If

		'NoTransacaoTEF
		If NoTransacaoTEF <> Nothing Then
			' Both tests compare with Nothing, which is 0 here, so either key left at 0 lets the
			' query return several checksum rows.
			If blnExisteWhere = False Then
				sql.AppendLine("WHERE    ")
				blnExisteWhere = True
			Else
				sql.AppendLine("         And ")
			End If

			sql.AppendLine("TransacaoTEF.No_TransacaoTEF=@NoTransacaoTEF")
		End If

		Return sql.ToString
	End Function

	''' <summary>
	''' Monta o SQL para executar o insert na tabela
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Friend Shared Function _consultarSQLInsert() As String

		Dim sql As New StringBuilder

		' The column list and the VALUES list match by position, so a column added to one must be
		' added to the other at the same place. Parameters here use underscored names such as
		' @Cd_PessoaUsuaria, and No_TransacaoTEF is supplied by the caller.
		sql.AppendLine("INSERT INTO TransacaoTEF")
		sql.AppendLine("           (Cd_PessoaUsuaria")
		sql.AppendLine("           ,Dt_Transacao")
		sql.AppendLine("           ,Hr_TransacaoHost")
		sql.AppendLine("           ,Hr_TransacaoLocal")
		sql.AppendLine("           ,Ic_ConciliadoComExtratoEletronicoCartao")
		sql.AppendLine("           ,Ic_Sincronizado")
		sql.AppendLine("           ,Nm_Bandeira")
		sql.AppendLine("           ,Nm_Rede")
		sql.AppendLine("           ,No_BDFezAtualizacao")
		sql.AppendLine("           ,No_BinCartao")
		sql.AppendLine("           ,No_OrigemTransacao")
		sql.AppendLine("           ,No_Recebimento")
		sql.AppendLine("           ,No_TipoParcelamento")
		sql.AppendLine("           ,No_TipoTransacao")
		sql.AppendLine("           ,No_Transacao")
		sql.AppendLine("           ,No_TransacaoCancelada")
		sql.AppendLine("           ,No_TransacaoTEF")
		sql.AppendLine("           ,No_TransacaoTEFDeCancelamento")
		sql.AppendLine("           ,Qt_Parcelas")
		sql.AppendLine("           ,Vl_Desconto")
		sql.AppendLine("           ,Vl_Transacao")
		sql.AppendLine("           ,Vl_Troco")
		sql.AppendLine("           ,No_BinCartao2")
		sql.AppendLine("           ,No_Identificacao")
		sql.AppendLine("           ,No_AndamentoTransacaoTEF")
		sql.AppendLine("           ,Nm_Portador")
		sql.AppendLine("           ,Ds_Autorizacao")
		sql.AppendLine("           ,Cd_Abastecimento")
		sql.AppendLine("           ,Ds_MensagemOperador")
		sql.AppendLine("           ,Ds_ImpressaoVia1")
		sql.AppendLine("           ,Ds_ImpressaoVia2")
		sql.AppendLine("           ,Cd_TipoNF")
		sql.AppendLine("           ,No_Nota")
		sql.AppendLine("           ,Cd_ContaAReceber")
		sql.AppendLine("           ,Cd_Caixa")
		sql.AppendLine("           ,Ic_PreRecebimento")
		sql.AppendLine("           ,Cd_BandeiraSitef)")
		sql.AppendLine("VALUES")
		sql.AppendLine("           (@Cd_PessoaUsuaria")
		sql.AppendLine("           ,@Dt_Transacao")
		sql.AppendLine("           ,@Hr_TransacaoHost")
		sql.AppendLine("           ,@Hr_TransacaoLocal")
		sql.AppendLine("           ,@Ic_ConciliadoComExtratoEletronicoCartao")
		sql.AppendLine("           ,@Ic_Sincronizado")
		sql.AppendLine("           ,@Nm_Bandeira")
		sql.AppendLine("           ,@Nm_Rede")
		sql.AppendLine("           ,@No_BDFezAtualizacao")
		sql.AppendLine("           ,@No_BinCartao")
		sql.AppendLine("           ,@No_OrigemTransacao")
		sql.AppendLine("           ,@No_Recebimento")
		sql.AppendLine("           ,@No_TipoParcelamento")
		sql.AppendLine("           ,@No_TipoTransacao")
		sql.AppendLine("           ,@No_Transacao")
		sql.AppendLine("           ,@No_TransacaoCancelada")
		sql.AppendLine("           ,@No_TransacaoTEF")
		sql.AppendLine("           ,@No_TransacaoTEFDeCancelamento")
		sql.AppendLine("           ,@Qt_Parcelas")
		sql.AppendLine("           ,@Vl_Desconto")
		sql.AppendLine("           ,@Vl_Transacao")
		sql.AppendLine("           ,@Vl_Troco")
		sql.AppendLine("           ,@No_BinCartao2")
		sql.AppendLine("           ,@No_Identificacao")
		sql.AppendLine("           ,@No_AndamentoTransacaoTEF")
		sql.AppendLine("           ,@Nm_Portador")
		sql.AppendLine("           ,@Ds_Autorizacao")
		sql.AppendLine("           ,@Cd_Abastecimento")
		sql.AppendLine("           ,@Ds_MensagemOperador")
		sql.AppendLine("           ,@Ds_ImpressaoVia1")
		sql.AppendLine("           ,@Ds_ImpressaoVia2")
		sql.AppendLine("           ,@Cd_TipoNF")
		sql.AppendLine("           ,@No_Nota")
		sql.AppendLine("           ,@Cd_ContaAReceber")
		sql.AppendLine("           ,@Cd_Caixa")
		sql.AppendLine("           ,@Ic_PreRecebimento")
		sql.AppendLine("           ,@Cd_BandeiraSitef)")

		Return sql.ToString
	End Function

	''' <summary>
	''' Monta o SQL para executar update na tabela
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Friend Shared Function _consultarSQLUpdate() As String

		Dim sql As New StringBuilder

		' Overwrites every non-key column from parameters, so the caller must bind the full set
		' even for fields it did not change. Cd_PessoaUsuaria and No_TransacaoTEF appear only in
		' the WHERE, so this string cannot move a row to another key.
		sql.AppendLine("Update TransacaoTEF")
		sql.AppendLine("SET    Dt_Transacao = @Dt_Transacao")
		sql.AppendLine("      ,Hr_TransacaoHost = @Hr_TransacaoHost")
		sql.AppendLine("      ,Hr_TransacaoLocal = @Hr_TransacaoLocal")
		sql.AppendLine("      ,Ic_ConciliadoComExtratoEletronicoCartao = @Ic_ConciliadoComExtratoEletronicoCartao")
		sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
		sql.AppendLine("      ,Nm_Bandeira = @Nm_Bandeira")
		sql.AppendLine("      ,Nm_Rede = @Nm_Rede")
		sql.AppendLine("      ,No_BDFezAtualizacao = @No_BDFezAtualizacao")
		sql.AppendLine("      ,No_BinCartao = @No_BinCartao")
		sql.AppendLine("      ,No_OrigemTransacao = @No_OrigemTransacao")
		sql.AppendLine("      ,No_Recebimento = @No_Recebimento")
		sql.AppendLine("      ,No_TipoParcelamento = @No_TipoParcelamento")
		sql.AppendLine("      ,No_TipoTransacao = @No_TipoTransacao")
		sql.AppendLine("      ,No_Transacao = @No_Transacao")
		sql.AppendLine("      ,No_TransacaoCancelada = @No_TransacaoCancelada")
		sql.AppendLine("      ,No_TransacaoTEFDeCancelamento = @No_TransacaoTEFDeCancelamento")
		sql.AppendLine("      ,Qt_Parcelas = @Qt_Parcelas")
		sql.AppendLine("      ,Vl_Desconto = @Vl_Desconto")
		sql.AppendLine("      ,Vl_Transacao = @Vl_Transacao")
		sql.AppendLine("      ,Vl_Troco = @Vl_Troco")
		sql.AppendLine("      ,No_BinCartao2 =@No_BinCartao2")
		sql.AppendLine("      ,No_Identificacao =@No_Identificacao")
		sql.AppendLine("      ,No_AndamentoTransacaoTEF =@No_AndamentoTransacaoTEF")
		sql.AppendLine("      ,Nm_Portador =@Nm_Portador")
		sql.AppendLine("      ,Ds_Autorizacao =@Ds_Autorizacao")
		sql.AppendLine("      ,Cd_Abastecimento =@Cd_Abastecimento")
		sql.AppendLine("      ,Ds_MensagemOperador =@Ds_MensagemOperador")
		sql.AppendLine("      ,Ds_ImpressaoVia1 =@Ds_ImpressaoVia1")
		sql.AppendLine("      ,Ds_ImpressaoVia2 =@Ds_ImpressaoVia2")
		sql.AppendLine("      ,Cd_TipoNF =@Cd_TipoNF")
		sql.AppendLine("      ,No_Nota =@No_Nota")
		sql.AppendLine("      ,Cd_ContaAReceber =@Cd_ContaAReceber")
		sql.AppendLine("      ,Cd_Caixa =@Cd_Caixa")
		sql.AppendLine("      ,Ic_PreRecebimento =@Ic_PreRecebimento")
		sql.AppendLine("     ,Cd_BandeiraSitef =@Cd_BandeiraSitef")
		' A key pair that matches no row updates nothing and raises no error.
		sql.AppendLine("WHERE Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		sql.AppendLine("      And No_TransacaoTEF = @No_TransacaoTEF")

		Return sql.ToString
	End Function

	''' <summary>
	''' Monta o SQL para executar delete na tabela
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Friend Shared Function _consultarSQLDelete() As String

		Dim sql As New StringBuilder

		' Deletes by the same key pair as the update; nothing in this string touches rows in other
		' tables.
		sql.AppendLine("DELETE ")
		sql.AppendLine("FROM   TransacaoTEF")
		sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
		sql.AppendLine("       And No_TransacaoTEF = @No_TransacaoTEF")

		Return sql.ToString
	End Function

	''' <summary>
	''' Retorna o Insert para uma TransacaoTEF
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Friend Shared Function _consultarTransacaoTEFSqlInsert() As String

		'DECLARACAO DE VARIÁVEIS
		Dim sql As New StringBuilder

		'CORPO DA FUNÇÃO
		sql.AppendLine("INSERT INTO TransacaoTEF")
		' Inserts only twelve columns; every other column gets its table default or NULL.
		sql.AppendLine("           (Cd_PessoaUsuaria")
		sql.AppendLine("           ,No_TransacaoTEF")
		sql.AppendLine("           ,No_TipoTransacao")
		sql.AppendLine("           ,No_OrigemTransacao")
		sql.AppendLine("           ,No_AndamentoTransacaoTEF")
		sql.AppendLine("           ,Vl_Transacao")
		sql.AppendLine("           ,Hr_TransacaoLocal")
		sql.AppendLine("           ,Nm_Bandeira")
		sql.AppendLine("           ,Cd_Abastecimento")
		sql.AppendLine("           ,No_Recebimento")
		sql.AppendLine("           ,Cd_Caixa")
		sql.AppendLine("           ,Ic_PreRecebimento)")
		sql.AppendLine("VALUES")
		sql.AppendLine("           (@Cd_PessoaUsuaria")
		sql.AppendLine("           ,@No_TransacaoTEF")
		sql.AppendLine("           ,@No_TipoTransacao")
		sql.AppendLine("           ,@No_OrigemTransacao")
		sql.AppendLine("           ,@No_AndamentoTransacaoTEF")
		sql.AppendLine("           ,@Vl_Transacao")
		sql.AppendLine("           ,@Hr_TransacaoLocal")
		sql.AppendLine("           ,@Nm_Bandeira")
		sql.AppendLine("           ,@Cd_Abastecimento")
		sql.AppendLine("           ,@No_Recebimento")
		sql.AppendLine("           ,@Cd_Caixa")
		sql.AppendLine("           ,@Ic_PreRecebimento)")

		Return sql.ToString

	End Function

	''' <summary>
	''' Retorna o Update para uma TransacaoTEF
	''' </summary>
	''' <returns></returns>
	''' <param name="NoAndamentoTransacaoTEF"></param>
	''' <remarks></remarks>
	Friend Shared Function _consultarTransacaoTEFSqlUpDate(ByVal NoAndamentoTransacaoTEF As Int32) As String

		'DECLARACAO DE VARIÁVEIS
		Dim sql As New StringBuilder

		'CORPO DA FUNÇÃO

		sql.AppendLine("UPDATE TransacaoTEF")
		' Mixes parameter styles. Status, origin, amount, time and key use names without
		' underscores (@NoAndamentoTransacaoTEF), while the three text fields use underscores
		' (@Ds_MensagemOperador), and the caller must bind both exactly.
		sql.AppendLine("SET    No_AndamentoTransacaoTEF=@NoAndamentoTransacaoTEF")
		sql.AppendLine("      ,No_OrigemTransacao=@NoOrigemTransacao")
		sql.AppendLine("      ,Vl_Transacao=@VlTransacao")
		sql.AppendLine("      ,Hr_TransacaoLocal=@HrTransacaoLocal")
		sql.AppendLine("      ,Ds_MensagemOperador =@Ds_MensagemOperador")
		sql.AppendLine("      ,Ds_ImpressaoVia1 =@Ds_ImpressaoVia1")
		sql.AppendLine("      ,Ds_ImpressaoVia2 =@Ds_ImpressaoVia2")

		' The status argument only shapes the text and is not bound here, so it must still be
		' passed as @NoAndamentoTransacaoTEF. For 22, the status
		' _AtualiazarTransacoesPenteParaNegadaComMasDeDoisDiasSQL assigns, the fuel, invoice type
		' and invoice number links are cleared as well; any other value leaves them as they were.
		If NoAndamentoTransacaoTEF = 22 Then
			sql.AppendLine("      ,Cd_Abastecimento = NULL")
			sql.AppendLine("      ,Cd_TipoNF = NULL")
			sql.AppendLine("      ,No_Nota = NULL")
		End If

		sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
		sql.AppendLine("       And No_TransacaoTEF = @NoTransacaoTEF")

		Return sql.ToString

	End Function

	''' <summary>
	''' Retorna o SQL para desfazer uma trasação de cancelamento na venda original.
	''' </summary>
	''' <returns></returns>
	Friend Shared Function _cancelarTransacaoInicialComBaseNaTransacaoDeCancelamentoSQL() As String

		' Returns a batch whose statements share the temporary table #Venda and rely on running in
		' this order on one connection.
		Dim sql As New StringBuilder

		' Drops any #Venda left on the connection first so the SELECT INTO below can create it
		' again; otherwise a second run on the same connection would fail because the table
		' already exists.
		sql.AppendLine("if object_id('tempdb..#Venda') is not null")
		sql.AppendLine("drop table #Venda")
		sql.AppendLine("")
		' Picks the single latest transaction of type 1 for the same company and amount whose
		' No_Transacao equals @NoTransacaoCancelada and that has not been cancelled yet. Ties on
		' Dt_Transacao are settled by the server. If nothing matches, #Venda stays empty and every
		' later statement changes no rows.
		sql.AppendLine("SELECT   TOP 1")
		sql.AppendLine("         TransacaoTEF.Cd_PessoaUsuaria,")
		sql.AppendLine("         TransacaoTEF.No_TransacaoTEF")
		sql.AppendLine("INTO     #Venda")
		sql.AppendLine("FROM     TransacaoTEF")
		sql.AppendLine("WHERE    TransacaoTEF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
		sql.AppendLine("         And TransacaoTEF.Vl_Transacao = @VlTransacao")
		sql.AppendLine("         And TransacaoTEF.No_Transacao = @NoTransacaoCancelada")
		' AppendLine ends the line before Append adds the literal 1, so the number begins the next
		' line ahead of the following And; SQL treats the line break as whitespace.
		sql.AppendLine("         And TransacaoTEF.No_TipoTransacao = ").Append(1)
		sql.AppendLine("         And TransacaoTEF.No_TransacaoTEFDeCancelamento IS NULL")
		' Strict less-than excludes rows dated at or after @DtTransacao.
		sql.AppendLine("         And TransacaoTEF.Dt_Transacao < @DtTransacao")
		sql.AppendLine("ORDER BY TransacaoTEF.Dt_Transacao Desc")
		sql.AppendLine("")
		sql.AppendLine("UPDATE   TransacaoTEF")
		' Links the chosen sale to the transaction @NoTransacaoTEF and clears its receipt, invoice
		' type and invoice number while setting status 21. The join through #Venda confines the
		' change to the one row picked above.
		sql.AppendLine("SET      No_TransacaoTEFDeCancelamento = @NoTransacaoTEF")
		sql.AppendLine("        ,No_Recebimento = NULL")
		sql.AppendLine("        ,Cd_TipoNF = NULL")
		sql.AppendLine("        ,No_Nota = NULL")
		sql.AppendLine("        ,No_AndamentoTransacaoTEF = ").Append(21)
		sql.AppendLine("FROM     #Venda")
		sql.AppendLine("         INNER JOIN TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = #Venda.Cd_PessoaUsuaria")
		sql.AppendLine("                    And TransacaoTEF.No_TransacaoTEF = #Venda.No_TransacaoTEF")
		sql.AppendLine("")
		sql.AppendLine("UPDATE   Recebimento")
		sql.AppendLine("SET      Cd_TipoRecebimento =").Append(5)
		sql.AppendLine("FROM     #Venda")
		sql.AppendLine("         INNER JOIN TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = #Venda.Cd_PessoaUsuaria")
		sql.AppendLine("                    And TransacaoTEF.No_TransacaoTEF = #Venda.No_TransacaoTEF")
		sql.AppendLine("         INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria")
		sql.AppendLine("                    And Recebimento.No_Recebimento = TransacaoTEF.No_Recebimento")
		sql.AppendLine("")
		sql.AppendLine("Delete   VendaCartao")
		sql.AppendLine("FROM     #Venda")
		sql.AppendLine("         INNER JOIN TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = #Venda.Cd_PessoaUsuaria")
		sql.AppendLine("                    And TransacaoTEF.No_TransacaoTEF = #Venda.No_TransacaoTEF")
		sql.AppendLine("         INNER JOIN VendaCartao ON VendaCartao.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria")
		sql.AppendLine("                    And VendaCartao.No_Recebimento = TransacaoTEF.No_Recebimento")
		sql.AppendLine("")
		' Drops #Venda again at the end so the temporary table does not stay on the connection
		' after the batch.
		sql.AppendLine("if object_id('tempdb..#Venda') is not null")
		sql.AppendLine("   drop table #Venda")
		sql.AppendLine("")

		Return sql.ToString()

	End Function

	''' <summary>
	''' Retorna o SQL para determinar se já existe um recebimento com transação TEF para esta transação
	''' ela já deveria ter sido recebida
	''' </summary>
	''' <returns></returns>
	Friend Shared Function _oberRecebimentoTEFSeExistirSQL() As String

		Dim sql As New StringBuilder

		' Needs @CdPessoaUsuaria, @CdTipoNF and @NoNota; an empty result means no receipt in
		' status 11 or 12 is yet tied to that invoice.
		sql.AppendLine("SELECT ")
		sql.AppendLine("       TransacaoTEF.Cd_PessoaUsuaria,")
		sql.AppendLine("       TransacaoTEF.Dt_Transacao,")
		sql.AppendLine("       TransacaoTEF.Hr_TransacaoHost,")
		sql.AppendLine("       TransacaoTEF.Hr_TransacaoLocal,")
		sql.AppendLine("       TransacaoTEF.Ic_ConciliadoComExtratoEletronicoCartao,")
		sql.AppendLine("       TransacaoTEF.Nm_Bandeira,")
		sql.AppendLine("       TransacaoTEF.Nm_Rede,")
		sql.AppendLine("       TransacaoTEF.No_BinCartao,")
		sql.AppendLine("       TransacaoTEF.No_OrigemTransacao,")
		sql.AppendLine("       TransacaoTEF.No_Recebimento,")
		sql.AppendLine("       TransacaoTEF.No_TipoParcelamento,")
		sql.AppendLine("       TransacaoTEF.No_TipoTransacao,")
		sql.AppendLine("       TransacaoTEF.No_Transacao,")
		sql.AppendLine("       TransacaoTEF.No_TransacaoCancelada,")
		sql.AppendLine("       TransacaoTEF.No_TransacaoTEF,")
		sql.AppendLine("       TransacaoTEF.No_TransacaoTEFDeCancelamento,")
		sql.AppendLine("       TransacaoTEF.Qt_Parcelas,")
		sql.AppendLine("       TransacaoTEF.Vl_Desconto,")
		sql.AppendLine("       TransacaoTEF.Vl_Transacao,")
		sql.AppendLine("       TransacaoTEF.Vl_Troco,")
		sql.AppendLine("       TransacaoTEF.No_BinCartao2,")
		sql.AppendLine("       TransacaoTEF.No_Identificacao,")
		sql.AppendLine("       TransacaoTEF.No_AndamentoTransacaoTEF,")
		sql.AppendLine("       TransacaoTEF.Nm_Portador,")
		sql.AppendLine("       TransacaoTEF.Ds_Autorizacao,")
		sql.AppendLine("       TransacaoTEF.Cd_Abastecimento,")
		sql.AppendLine("       TransacaoTEF.Ds_MensagemOperador,")
		sql.AppendLine("       TransacaoTEF.Ds_ImpressaoVia1,")
		sql.AppendLine("       TransacaoTEF.Ds_ImpressaoVia2,")
		sql.AppendLine("       TransacaoTEF.Cd_TipoNF,")
		sql.AppendLine("       TransacaoTEF.No_Nota,")
		' This list is shorter than the other selects: Ic_Sincronizado, No_BDFezAtualizacao,
		' Cd_ContaAReceber, Cd_Caixa, Cd_BandeiraSitef and the checksum are not returned, so code
		' reading the result must not expect them.
		sql.AppendLine("       TransacaoTEF.Ic_PreRecebimento")
		sql.AppendLine("FROM   TransacaoTEF")
		' The INNER JOIN keeps only transactions whose receipt already has a RecebimentoNotaSaida
		' row, and the WHERE narrows it to that invoice.
		sql.AppendLine("       INNER JOIN RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria")
		sql.AppendLine("                                      AND RecebimentoNotaSaida.No_Recebimento = TransacaoTEF.No_Recebimento")
		sql.AppendLine("WHERE  RecebimentoNotaSaida.Cd_PessoaUsuaria =@CdPessoaUsuaria")
		sql.AppendLine("       And RecebimentoNotaSaida.Cd_TipoNF =@CdTipoNF")
		sql.AppendLine("       And RecebimentoNotaSaida.No_Nota =@NoNota")
		sql.AppendLine("       And TransacaoTEF.No_AndamentoTransacaoTEF In (11,12)")

		Return sql.ToString()

	End Function

	''' <summary>
	''' Retorna o SQL que determina os erros de transações não vinculadas ou não desvinculadas
	''' a transações pré recebimentos
	''' </summary>
	''' <returns></returns>
	Friend Shared Function _errosTransacaoPreRecebimentoTefNaoVinculadoNfceSQL() As String

		Dim sql As New StringBuilder

		' Builds one readable line per problem row from the transaction number, amount and
		' receipt. The INNER JOIN on Recebimento keeps No_Recebimento from being NULL here, and
		' Convert to Varchar without a length allows 30 characters.
		sql.AppendLine("SELECT 'Transacao : ' + Convert(Varchar,TransacaoTEF.No_TransacaoTEF) + ' ,Valor : ' +")
		sql.AppendLine("       Convert(Varchar,TransacaoTEF.Vl_Transacao) + ',Recebimentto : ' + ")
		sql.AppendLine("       Convert(Varchar,TransacaoTEF.No_Recebimento) + ' sem vinculo a nota' As Ds_Resultado")
		sql.AppendLine("FROM   TransacaoTEF")
		sql.AppendLine("       INNER JOIN Recebimento On Recebimento.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria")
		sql.AppendLine("                  And Recebimento.No_Recebimento = TransacaoTEF.No_Recebimento")
		sql.AppendLine("       LEFT JOIN  RecebimentoNotaSaida On RecebimentoNotaSaida.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria")
		sql.AppendLine("                  And RecebimentoNotaSaida.No_Recebimento = TransacaoTEF.No_Recebimento")
		sql.AppendLine("       LEFT JOIN  RecebimentoCupom On RecebimentoCupom.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria")
		sql.AppendLine("                  And RecebimentoCupom.No_Recebimento = TransacaoTEF.No_Recebimento")
		' Uses the same filters as the pre-fuel query except that Abastecimento and the
		' pre-receipt flag are not checked. Any status 11 or 12 transaction on this company and
		' cashier with no invoice or coupon link is reported.
		sql.AppendLine("WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
		sql.AppendLine("       And Recebimento.Cd_Caixa = @CdCaixa")
		sql.AppendLine("       And TransacaoTEF.Cd_Abastecimento Is NULL")
		sql.AppendLine("       And TransacaoTEF.Cd_TipoNF Is NULL")
		sql.AppendLine("       And TransacaoTEF.No_Nota Is NULL")
		sql.AppendLine("       And RecebimentoNotaSaida.No_Recebimento Is NULL")
		sql.AppendLine("       And RecebimentoCupom.No_Recebimento Is NULL")
		sql.AppendLine("       And (TransacaoTEF.No_AndamentoTransacaoTEF = 11")
		sql.AppendLine("            Or TransacaoTEF.No_AndamentoTransacaoTEF = 12)")

		Return sql.ToString

	End Function

	''' <summary>
	''' Retorna o SQL que desvincula a transação TEF de um NoRecebimento
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Friend Shared Function _desvincularRecebimentoSQL() As String

		Dim sql As New StringBuilder

		' Clears No_Recebimento on the given receipt's transactions. Rows in status 11 or 12, rows
		' flagged as pre-receipt, and rows whose receipt has an Abastecimento entry are left
		' untouched.
		sql.AppendLine("Update TransacaoTEF")
		sql.AppendLine("Set    No_Recebimento = Null")
		sql.AppendLine("FROM   TransacaoTEF")
		' This LEFT JOIN paired with 'Abastecimento.No_Recebimento IS NULL' works as an anti-join:
		' a transaction passes only when no Abastecimento row shares its company and receipt.
		sql.AppendLine("       LEFT JOIN Abastecimento ON Abastecimento.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria")
		sql.AppendLine("                              And Abastecimento.No_Recebimento = TransacaoTEF.No_Recebimento")
		sql.AppendLine("WHERE  TransacaoTEF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
		sql.AppendLine("       And TransacaoTEF.No_Recebimento = @NoRecebimento")
		' NOT IN is unknown for a NULL status, so a row whose No_AndamentoTransacaoTEF is NULL is
		' also left alone.
		sql.AppendLine("       And TransacaoTEF.No_AndamentoTransacaoTEF NOT IN (11,12)")
		sql.AppendLine("       And IsNull(TransacaoTEF.Ic_PreRecebimento,0) = 0")
		sql.AppendLine("       And Abastecimento.No_Recebimento IS NULL")

		Return sql.ToString
	End Function

	''' <summary>
	''' Atualiza para 22 Negada, todas as transações que estão pendentes a mais de 2 dias
	''' na tabela TRansacao TEF.
	''' </summary>
	''' <returns></returns>
	Friend Shared Function _AtualiazarTransacoesPenteParaNegadaComMasDeDoisDiasSQL() As String

		Dim sql As New StringBuilder

		' Applies to every company at once and needs no parameters; only rows in status 2 move to
		' 22.
		sql.AppendLine("UpDate TransacaoTEF")
		sql.AppendLine("Set    No_AndamentoTransacaoTEF = 22")
		sql.AppendLine("Where  No_AndamentoTransacaoTEF = 2")
		' DATEDIFF with DAY counts midnight boundaries, not 24-hour spans. A row stamped late on
		' the 1st is changed from the 4th on (3 > 2) but not on the 3rd (2). ABS lets rows dated
		' more than two days ahead qualify too, and a NULL Hr_TransacaoLocal never matches.
		sql.AppendLine("       AND ABS(DATEDIFF(DAY ,Hr_TransacaoLocal,GetDate())) > 2")
		sql.AppendLine("")

		Return sql.ToString

	End Function

	''' <summary>
	''' Função que verifica se o abastecimento já existe em uma transação TEF
	''' </summary>
	''' <returns></returns>
	Friend Shared Function _verificarSeAbastecimentoJaEstaEmUmaTransacaoSQL() As String

		'DECLARACAO DE VARIÁVEIS
		Dim sql As New System.Text.StringBuilder

		'CORPO DA FUNCAO
		sql.AppendLine("SELECT")
		' Returns one row per transaction that already carries @CdAbastecimento for the company.
		' An empty result means the fuel record is not in any transaction, and several rows mean
		' it is in more than one.
		sql.AppendLine("       TransacaoTEF.Cd_PessoaUsuaria")
		sql.AppendLine("FROM   TransacaoTEF")
		sql.AppendLine("WHERE  TransacaoTEF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
		' Equality with the parameter never matches a NULL Cd_Abastecimento, so transactions
		' without a fuel record are never returned.
		sql.AppendLine("       And TransacaoTEF.Cd_Abastecimento =@CdAbastecimento")

		Return sql.ToString

	End Function

#End Region

End Class
