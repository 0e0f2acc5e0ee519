' Gives the application one entry point for reading, saving, creating and deleting card
' receivables, and for a receipt reconciliation report. Each call goes through the same steps:
' open the BancoDeDados connection, check the action with _acessoPermitido, get a DAL from
' FabricaDeDados, and either map DbDataReader rows into RecebivelCartaoBO or
' ConciliacaoRecebimentoVO objects or pass the shared connection to the business objects so they
' persist themselves. The Public methods open and close the connection themselves. The Friend
' underscore methods expect the caller to manage it. Writes that cover several rows run inside a
' new TransactionScope, so they are committed or discarded together.
Imports System.Data.Common
Imports System.Transactions

Public Class RecebivelCartaoBP

#Region "Atributos"

	''' <summary>
	''' Connection wrapper shared by every query and save in this instance, and handed to each
	''' RecebivelCartaoBO through its constructor or DefinirBDados.
	''' </summary>
	Private _BDados As BancoDeDados
	''' <summary>
	''' User whose identity _acessoPermitido resolves before each guarded operation.
	''' </summary>
	Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

#End Region

#Region "construtores"

	''' <summary>
	''' Always throws, so an instance can only be built with a module or with an existing
	''' BancoDeDados.
	''' </summary>
	Public Sub New()

		Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe RecebivelCartaoBP sem informar o módulo do Sistema")

	End Sub

	''' <summary>
	''' Builds a BancoDeDados for the given system module, with an empty string as its second
	''' argument, and keeps the user for permission checks.
	''' </summary>
	Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema,
				 ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)

		' Each listed module maps to a BancoDeDados of that same module. Any value not listed
		' leaves _BDados as Nothing, so the first later call to BDados.AbrirConexao fails with a
		' NullReferenceException.
		Select Case NoModuloSistema
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Contas_Receber
				Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Contas_Receber, "")
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Contas_Pagar
				Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Contas_Pagar, "")
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.CVP
				Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.CVP, "")
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ERP
				Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ERP, "")
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.CAW
				Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.CAW, "")
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.DFE
				Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.DFE, "")
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ExpedicaoERP
				Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ExpedicaoERP, "")
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.GestaoNotaFiscalERP
				Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.GestaoNotaFiscalERP, "")
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.GestaoNotaFiscalCAR
				Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.GestaoNotaFiscalCAR, "")
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.GestaoNotaFiscalDFE
				Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.GestaoNotaFiscalDFE, "")
		End Select

		Me._usuarioVO = UsuarioVO

	End Sub

	''' <summary>
	''' Reuses a BancoDeDados the caller already holds, so this object works on the same connection
	''' as the caller instead of opening its own.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados,
				   ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)

		Me._BDados = BDados

		Me._usuarioVO = UsuarioVO

	End Sub

#End Region

#Region "Propriedades"

	Public ReadOnly Property BDados As BancoDeDados

		Get

			Return Me._BDados

		End Get

	End Property

	Public ReadOnly Property usuarioVO As BriviLio.Valor.Comum.UsuarioVO

		Get

			Return Me._usuarioVO

		End Get

	End Property

#End Region

#Region "Métodos Públicos"

#Region "Consultar_Business"

	''' <summary>
	''' Lists receivables by running the DAL query with both filters. An omitted optional Integer
	''' arrives as 0, because Nothing for Integer is 0, and that 0 is passed to the DAL as is.
	''' Returns an empty list when no rows come back.
	''' </summary>
	Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = Nothing,
							Optional ByVal CdRecebivelCartao As Integer = Nothing) _
							As List(Of RecebivelCartaoBO)

		Dim oRecebivelCartaoDAL As IRecebivelCartaoDAL = FabricaDeDados.FabricarRecebivelCartaoDAL
		Dim odatareader As DbDataReader = Nothing
		Dim ListaRecebivelCartaoBO As New List(Of RecebivelCartaoBO)

		Try
			' The connection is opened before the permission check because _acessoPermitido looks
			' up the user through BDados.
			BDados.AbrirConexao()

			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			' The reader belongs to this method, and the Finally block closes it on both success
			' and failure.
			odatareader = oRecebivelCartaoDAL._consultar(BDados, CdPessoaUsuaria, CdRecebivelCartao)
			Do While odatareader.Read

				' Each row gets its own business object bound to the same BancoDeDados, so it can
				' later save or delete itself on this connection.
				Dim oRecebivelCartaoBO As New RecebivelCartaoBO(BDados)

				With oRecebivelCartaoBO

					' Every column follows the same rule. A DBNull value assigns Nothing, which
					' becomes the type's default for a non-nullable property (0, False, or the
					' minimum Date). Any other value is converted with CInt, CDate, CBool or CDec,
					' which throw if the stored value cannot be converted.
					If Not IsDBNull(odatareader.Item("Cd_AdministradoraCartao")) Then
						.CdAdministradoraCartao = CInt(odatareader.Item("Cd_AdministradoraCartao"))
					Else
						.CdAdministradoraCartao = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Cd_BandeiraCartao")) Then
						.CdBandeiraCartao = CInt(odatareader.Item("Cd_BandeiraCartao"))
					Else
						.CdBandeiraCartao = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Cd_PessoaUsuaria")) Then
						.CdPessoaUsuaria = CInt(odatareader.Item("Cd_PessoaUsuaria"))
					Else
						.CdPessoaUsuaria = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Cd_RecebivelCartao")) Then
						.CdRecebivelCartao = CInt(odatareader.Item("Cd_RecebivelCartao"))
					Else
						.CdRecebivelCartao = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Dt_Vencimento")) Then
						.DtVencimento = CDate(odatareader.Item("Dt_Vencimento"))
					Else
						.DtVencimento = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Dt_Venda")) Then
						.DtVenda = CDate(odatareader.Item("Dt_Venda"))
					Else
						.DtVenda = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Ic_Atualizar")) Then
						.IcAtualizar = CBool(odatareader.Item("Ic_Atualizar"))
					Else
						.IcAtualizar = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Ic_Sincronizado")) Then
						.IcSincronizado = CBool(odatareader.Item("Ic_Sincronizado"))
					Else
						.IcSincronizado = Nothing
					End If
					If Not IsDBNull(odatareader.Item("No_TipoRecebivelCartao")) Then
						.NoTipoRecebivelCartao = CInt(odatareader.Item("No_TipoRecebivelCartao"))
					Else
						.NoTipoRecebivelCartao = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Vl_Ajuste")) Then
						.VlAjuste = CDec(odatareader.Item("Vl_Ajuste"))
					Else
						.VlAjuste = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Vl_AReceber")) Then
						.VlAReceber = CDec(odatareader.Item("Vl_AReceber"))
					Else
						.VlAReceber = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Vl_Desconto")) Then
						.VlDesconto = CDec(odatareader.Item("Vl_Desconto"))
					Else
						.VlDesconto = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Vl_JurosAntecipacao")) Then
						.VlJurosAntecipacao = CDec(odatareader.Item("Vl_JurosAntecipacao"))
					Else
						.VlJurosAntecipacao = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Vl_Recebido")) Then
						.VlRecebido = CDec(odatareader.Item("Vl_Recebido"))
					Else
						.VlRecebido = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Vl_Saldo")) Then
						.VlSaldo = CDec(odatareader.Item("Vl_Saldo"))
					Else
						.VlSaldo = Nothing
					End If
					' The checksum is copied as the raw reader value with no conversion, so its
					' runtime type is whatever the provider returns for that column.
					If Not IsDBNull(odatareader.Item("No_CheckSum")) Then
						.NoCheckSum = odatareader.Item("No_CheckSum")
					Else
						.NoCheckSum = Nothing
					End If

				End With

				ListaRecebivelCartaoBO.Add(oRecebivelCartaoBO)

			Loop

		Catch ex As Exception

			Throw ex

		Finally

			' Runs on both success and failure, so the connection this method opened never stays
			' open after it returns or throws.
			BDados.FecharConexao()

			If odatareader IsNot Nothing Then

				odatareader.Close()

			End If

		End Try

		Return ListaRecebivelCartaoBO

	End Function

	''' <summary>
	''' Fetches a single receivable by user and receivable code, and builds its object from the
	''' first row only.
	''' </summary>
	Public Function Obter(ByRef CdPessoaUsuaria As Integer,
						   ByRef CdRecebivelCartao As Integer) _
								As RecebivelCartaoBO

		' Rejects the call only when both codes are 0. For example (0, 5) or (7, 0) goes on to the
		' DAL, but (0, 0) throws. The And evaluates both sides, which does no harm here.
		If CdPessoaUsuaria = Nothing And CdRecebivelCartao = Nothing Then
			Throw New Exception("Erro na consulta da RecebivelCartao, não foi informado o código para pesquisa")
		End If

		Dim oRecebivelCartaoDAL As IRecebivelCartaoDAL = FabricaDeDados.FabricarRecebivelCartaoDAL

		Dim odatareader As DbDataReader

		Dim oRecebivelCartaoBO As RecebivelCartaoBO = Nothing

		Try
			BDados.AbrirConexao()

			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			odatareader = oRecebivelCartaoDAL._obter(BDados,
													   CdPessoaUsuaria,
													   CdRecebivelCartao)

			' Any rows after the first are ignored.
			If odatareader.Read Then

				oRecebivelCartaoBO = New RecebivelCartaoBO(BDados)

				With oRecebivelCartaoBO

					If Not IsDBNull(odatareader.Item("Cd_AdministradoraCartao")) Then
						.CdAdministradoraCartao = CInt(odatareader.Item("Cd_AdministradoraCartao"))
					Else
						.CdAdministradoraCartao = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Cd_BandeiraCartao")) Then
						.CdBandeiraCartao = CInt(odatareader.Item("Cd_BandeiraCartao"))
					Else
						.CdBandeiraCartao = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Cd_PessoaUsuaria")) Then
						.CdPessoaUsuaria = CInt(odatareader.Item("Cd_PessoaUsuaria"))
					Else
						.CdPessoaUsuaria = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Cd_RecebivelCartao")) Then
						.CdRecebivelCartao = CInt(odatareader.Item("Cd_RecebivelCartao"))
					Else
						.CdRecebivelCartao = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Dt_Vencimento")) Then
						.DtVencimento = CDate(odatareader.Item("Dt_Vencimento"))
					Else
						.DtVencimento = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Dt_Venda")) Then
						.DtVenda = CDate(odatareader.Item("Dt_Venda"))
					Else
						.DtVenda = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Ic_Atualizar")) Then
						.IcAtualizar = CBool(odatareader.Item("Ic_Atualizar"))
					Else
						.IcAtualizar = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Ic_Sincronizado")) Then
						.IcSincronizado = CBool(odatareader.Item("Ic_Sincronizado"))
					Else
						.IcSincronizado = Nothing
					End If
					If Not IsDBNull(odatareader.Item("No_TipoRecebivelCartao")) Then
						.NoTipoRecebivelCartao = CInt(odatareader.Item("No_TipoRecebivelCartao"))
					Else
						.NoTipoRecebivelCartao = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Vl_Ajuste")) Then
						.VlAjuste = CDec(odatareader.Item("Vl_Ajuste"))
					Else
						.VlAjuste = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Vl_AReceber")) Then
						.VlAReceber = CDec(odatareader.Item("Vl_AReceber"))
					Else
						.VlAReceber = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Vl_Desconto")) Then
						.VlDesconto = CDec(odatareader.Item("Vl_Desconto"))
					Else
						.VlDesconto = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Vl_JurosAntecipacao")) Then
						.VlJurosAntecipacao = CDec(odatareader.Item("Vl_JurosAntecipacao"))
					Else
						.VlJurosAntecipacao = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Vl_Recebido")) Then
						.VlRecebido = CDec(odatareader.Item("Vl_Recebido"))
					Else
						.VlRecebido = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Vl_Saldo")) Then
						.VlSaldo = CDec(odatareader.Item("Vl_Saldo"))
					Else
						.VlSaldo = Nothing
					End If
					If Not IsDBNull(odatareader.Item("No_CheckSum")) Then
						.NoCheckSum = odatareader.Item("No_CheckSum")
					Else
						.NoCheckSum = Nothing
					End If

				End With

			End If

		Catch ex As Exception

			Throw ex

		Finally

			BDados.FecharConexao()

			If odatareader IsNot Nothing Then

				odatareader.Close()

			End If

		End Try

		' Returns Nothing when the query finds no row, so callers must check for Nothing before
		' using the result.
		Return oRecebivelCartaoBO

	End Function

#End Region

#Region "Consultar_Facade"

	''' <summary>
	''' Same query and column mapping as Consultar, but it neither opens nor closes the connection.
	''' It is meant for callers inside this layer that already hold an open BancoDeDados, for
	''' example within their own transaction.
	''' </summary>
	Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = Nothing,
							Optional ByVal CdRecebivelCartao As Integer = Nothing) _
							As List(Of RecebivelCartaoBO)

		Dim oRecebivelCartaoDAL As IRecebivelCartaoDAL = FabricaDeDados.FabricarRecebivelCartaoDAL
		Dim odatareader As DbDataReader = Nothing
		Dim ListaRecebivelCartaoBO As New List(Of RecebivelCartaoBO)

		Try

			' Still checks permission, and that check assumes the caller has already opened the
			' connection.
			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			odatareader = oRecebivelCartaoDAL._consultar(BDados, CdPessoaUsuaria, CdRecebivelCartao)
			Do While odatareader.Read

				Dim oRecebivelCartaoBO As New RecebivelCartaoBO(BDados)

				With oRecebivelCartaoBO

					If Not IsDBNull(odatareader.Item("Cd_AdministradoraCartao")) Then
						.CdAdministradoraCartao = CInt(odatareader.Item("Cd_AdministradoraCartao"))
					Else
						.CdAdministradoraCartao = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Cd_BandeiraCartao")) Then
						.CdBandeiraCartao = CInt(odatareader.Item("Cd_BandeiraCartao"))
					Else
						.CdBandeiraCartao = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Cd_PessoaUsuaria")) Then
						.CdPessoaUsuaria = CInt(odatareader.Item("Cd_PessoaUsuaria"))
					Else
						.CdPessoaUsuaria = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Cd_RecebivelCartao")) Then
						.CdRecebivelCartao = CInt(odatareader.Item("Cd_RecebivelCartao"))
					Else
						.CdRecebivelCartao = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Dt_Vencimento")) Then
						.DtVencimento = CDate(odatareader.Item("Dt_Vencimento"))
					Else
						.DtVencimento = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Dt_Venda")) Then
						.DtVenda = CDate(odatareader.Item("Dt_Venda"))
					Else
						.DtVenda = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Ic_Atualizar")) Then
						.IcAtualizar = CBool(odatareader.Item("Ic_Atualizar"))
					Else
						.IcAtualizar = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Ic_Sincronizado")) Then
						.IcSincronizado = CBool(odatareader.Item("Ic_Sincronizado"))
					Else
						.IcSincronizado = Nothing
					End If
					If Not IsDBNull(odatareader.Item("No_TipoRecebivelCartao")) Then
						.NoTipoRecebivelCartao = CInt(odatareader.Item("No_TipoRecebivelCartao"))
					Else
						.NoTipoRecebivelCartao = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Vl_Ajuste")) Then
						.VlAjuste = CDec(odatareader.Item("Vl_Ajuste"))
					Else
						.VlAjuste = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Vl_AReceber")) Then
						.VlAReceber = CDec(odatareader.Item("Vl_AReceber"))
					Else
						.VlAReceber = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Vl_Desconto")) Then
						.VlDesconto = CDec(odatareader.Item("Vl_Desconto"))
					Else
						.VlDesconto = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Vl_JurosAntecipacao")) Then
						.VlJurosAntecipacao = CDec(odatareader.Item("Vl_JurosAntecipacao"))
					Else
						.VlJurosAntecipacao = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Vl_Recebido")) Then
						.VlRecebido = CDec(odatareader.Item("Vl_Recebido"))
					Else
						.VlRecebido = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Vl_Saldo")) Then
						.VlSaldo = CDec(odatareader.Item("Vl_Saldo"))
					Else
						.VlSaldo = Nothing
					End If
					If Not IsDBNull(odatareader.Item("No_CheckSum")) Then
						.NoCheckSum = odatareader.Item("No_CheckSum")
					Else
						.NoCheckSum = Nothing
					End If

				End With

				ListaRecebivelCartaoBO.Add(oRecebivelCartaoBO)

			Loop

		Catch ex As Exception

			Throw ex

		Finally

			' Only the reader is closed here. The connection stays in whatever state the caller
			' left it.
			If odatareader IsNot Nothing Then

				odatareader.Close()

			End If

		End Try

		Return ListaRecebivelCartaoBO

	End Function

	''' <summary>
	''' Same lookup and mapping as Obter, but it leaves the connection's lifetime to the caller. It
	''' returns Nothing when no row matches and throws when both codes are 0.
	''' </summary>
	Friend Function _obter(ByRef CdPessoaUsuaria As Integer,
						   ByRef CdRecebivelCartao As Integer) _
								As RecebivelCartaoBO

		If CdPessoaUsuaria = Nothing And CdRecebivelCartao = Nothing Then
			Throw New Exception("Erro na consulta da RecebivelCartao, não foi informado o código para pesquisa")
		End If

		Dim oRecebivelCartaoDAL As IRecebivelCartaoDAL = FabricaDeDados.FabricarRecebivelCartaoDAL

		Dim odatareader As DbDataReader

		Dim oRecebivelCartaoBO As RecebivelCartaoBO = Nothing

		Try

			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			odatareader = oRecebivelCartaoDAL._obter(BDados,
													   CdPessoaUsuaria,
													   CdRecebivelCartao)

			If odatareader.Read Then

				oRecebivelCartaoBO = New RecebivelCartaoBO(BDados)

				With oRecebivelCartaoBO

					If Not IsDBNull(odatareader.Item("Cd_AdministradoraCartao")) Then
						.CdAdministradoraCartao = CInt(odatareader.Item("Cd_AdministradoraCartao"))
					Else
						.CdAdministradoraCartao = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Cd_BandeiraCartao")) Then
						.CdBandeiraCartao = CInt(odatareader.Item("Cd_BandeiraCartao"))
					Else
						.CdBandeiraCartao = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Cd_PessoaUsuaria")) Then
						.CdPessoaUsuaria = CInt(odatareader.Item("Cd_PessoaUsuaria"))
					Else
						.CdPessoaUsuaria = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Cd_RecebivelCartao")) Then
						.CdRecebivelCartao = CInt(odatareader.Item("Cd_RecebivelCartao"))
					Else
						.CdRecebivelCartao = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Dt_Vencimento")) Then
						.DtVencimento = CDate(odatareader.Item("Dt_Vencimento"))
					Else
						.DtVencimento = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Dt_Venda")) Then
						.DtVenda = CDate(odatareader.Item("Dt_Venda"))
					Else
						.DtVenda = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Ic_Atualizar")) Then
						.IcAtualizar = CBool(odatareader.Item("Ic_Atualizar"))
					Else
						.IcAtualizar = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Ic_Sincronizado")) Then
						.IcSincronizado = CBool(odatareader.Item("Ic_Sincronizado"))
					Else
						.IcSincronizado = Nothing
					End If
					If Not IsDBNull(odatareader.Item("No_TipoRecebivelCartao")) Then
						.NoTipoRecebivelCartao = CInt(odatareader.Item("No_TipoRecebivelCartao"))
					Else
						.NoTipoRecebivelCartao = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Vl_Ajuste")) Then
						.VlAjuste = CDec(odatareader.Item("Vl_Ajuste"))
					Else
						.VlAjuste = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Vl_AReceber")) Then
						.VlAReceber = CDec(odatareader.Item("Vl_AReceber"))
					Else
						.VlAReceber = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Vl_Desconto")) Then
						.VlDesconto = CDec(odatareader.Item("Vl_Desconto"))
					Else
						.VlDesconto = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Vl_JurosAntecipacao")) Then
						.VlJurosAntecipacao = CDec(odatareader.Item("Vl_JurosAntecipacao"))
					Else
						.VlJurosAntecipacao = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Vl_Recebido")) Then
						.VlRecebido = CDec(odatareader.Item("Vl_Recebido"))
					Else
						.VlRecebido = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Vl_Saldo")) Then
						.VlSaldo = CDec(odatareader.Item("Vl_Saldo"))
					Else
						.VlSaldo = Nothing
					End If
					If Not IsDBNull(odatareader.Item("No_CheckSum")) Then
						.NoCheckSum = odatareader.Item("No_CheckSum")
					Else
						.NoCheckSum = Nothing
					End If

				End With

			End If

		Catch ex As Exception

			Throw ex

		Finally

			If odatareader IsNot Nothing Then

				odatareader.Close()

			End If

		End Try

		Return oRecebivelCartaoBO

	End Function
#End Region

#Region "Salvar_Business"

	''' <summary>
	''' Saves a batch of receivables as one unit: either every changed item is written or none is.
	''' </summary>
	Public Sub Salvar(ByRef RecebivelCartaoBO As List(Of RecebivelCartaoBO))

		Try
			BDados.AbrirConexao()

			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			End If

			' The permission check runs on its own connection, which is closed before the
			' transaction starts so the reopened connection is created inside the new scope.
			BDados.FecharConexao()

			' RequiresNew starts a transaction of its own, even if the caller is already inside an
			' ambient one, so this batch commits or rolls back on its own.
			Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

				' Opened inside the scope so the connection takes part in the scope's transaction.
				BDados.AbrirConexao()

				For Each item In RecebivelCartaoBO

					' Only items flagged as changed are written. An empty list, or one with no
					' changed items, completes the scope without saving anything, and a Nothing
					' list throws at the loop.
					If item.FoiAtualizado Then
						' Each item is pointed at this instance's connection before saving, so
						' every write uses the connection opened inside the scope.
						item.DefinirBDados(BDados)
						item._salvar()
					End If

				Next

				' Marks the transaction to commit when the Using block ends. If any _salvar
				' throws, this line is skipped and disposing the scope rolls back the writes
				' already made.
				scope.Complete()

			End Using

		Catch ex As Exception

			Throw ex

		Finally

			BDados.FecharConexao()

		End Try

	End Sub

	''' <summary>
	''' Saves one receivable inside its own new transaction. Unlike the list overload, it does not
	''' look at FoiAtualizado, so the object is always passed to _salvar.
	''' </summary>
	Public Sub Salvar(ByRef RecebivelCartaoBO As RecebivelCartaoBO)

		Try
			BDados.AbrirConexao()

			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			End If

			BDados.FecharConexao()

			Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

				BDados.AbrirConexao()

				RecebivelCartaoBO.DefinirBDados(BDados)

				RecebivelCartaoBO._salvar()

				scope.Complete()

			End Using

		Catch ex As Exception

			Throw ex

		Finally

			BDados.FecharConexao()

		End Try

	End Sub

	''' <summary>
	''' Creates an empty receivable bound to this instance's BancoDeDados, once the user is allowed
	''' to change data.
	''' </summary>
	Public Function Novo() As RecebivelCartaoBO

		Try
			BDados.AbrirConexao()

			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			End If

			Return New RecebivelCartaoBO(BDados)

		Catch ex As Exception

			Throw ex

		Finally

			' Runs after the new object has been built as the return value, so the object goes
			' back to the caller while its shared connection is closed.
			BDados.FecharConexao()

		End Try

	End Function

	''' <summary>
	''' Inserts one receivable on the shared connection without a TransactionScope and returns the
	''' Integer produced by the object's _incluir.
	''' </summary>
	Public Function Incluir(ByRef RecebivelCartao As RecebivelCartaoBO) As Integer

		Try
			BDados.AbrirConexao()

			If Not _acessoPermitido("Incluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
			End If

			RecebivelCartao.DefinirBDados(BDados)

			' The Finally block closes the connection after _incluir has produced the value that
			' is returned.
			Return RecebivelCartao._incluir()

		Catch ex As Exception

			Throw ex

		Finally

			BDados.FecharConexao()

		End Try

	End Function

	''' <summary>
	''' Updates one receivable on the shared connection without a TransactionScope, after checking
	''' the Alterar permission.
	''' </summary>
	Public Sub Alterar(ByRef RecebivelCartao As RecebivelCartaoBO)

		Try
			BDados.AbrirConexao()

			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			End If

			RecebivelCartao.DefinirBDados(BDados)

			RecebivelCartao._alterar()

		Catch ex As Exception

			Throw ex

		Finally

			BDados.FecharConexao()

		End Try

	End Sub

	''' <summary>
	''' Deletes every receivable in the list inside one new transaction, so a failure on any item
	''' rolls back the deletes done before it.
	''' </summary>
	Public Sub Excluir(ByRef RecebivelCartaoBO As List(Of RecebivelCartaoBO), Optional ByVal IcSincronizando As Boolean = Nothing)

		Try
			BDados.AbrirConexao()

			If Not _acessoPermitido("Excluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			End If

			BDados.FecharConexao()

			Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

				BDados.AbrirConexao()

				' Every item is deleted with no FoiAtualizado filter, unlike the list overload of
				' Salvar.
				For Each item In RecebivelCartaoBO
					item.DefinirBDados(BDados)

					item._excluir()

				Next

				scope.Complete()

			End Using

		Catch ex As Exception

			Throw ex

		Finally

			BDados.FecharConexao()

		End Try

	End Sub

	''' <summary>
	''' Deletes one receivable inside its own new transaction, following the same order of steps as
	''' the list overload.
	''' </summary>
	Public Sub Excluir(ByRef RecebivelCartaoBO As RecebivelCartaoBO, Optional ByVal IcSincronizando As Boolean = Nothing)
		Try
			BDados.AbrirConexao()

			If Not _acessoPermitido("Excluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			End If

			BDados.FecharConexao()

			Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

				BDados.AbrirConexao()

				RecebivelCartaoBO.DefinirBDados(BDados)

				RecebivelCartaoBO._excluir()

				scope.Complete()

			End Using

		Catch ex As Exception

			Throw ex

		Finally

			BDados.FecharConexao()

		End Try

	End Sub

#End Region

#Region "Métodos Privados"

	''' <summary>
	''' Decides whether the current user may perform the named action. The names Consultar, Incluir,
	''' Alterar, Excluir and Imprimir all return True, and any other name throws instead of
	''' returning False.
	''' </summary>
	Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

		Dim Autorizado As Boolean = False

		Dim oUsuarioBO As UsuarioBO

		' Resolves the user from usuarioVO through the shared BancoDeDados, which is why every
		' public caller opens the connection before calling this method.
		oUsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

		Select Case dsMetodo

			Case "Consultar"

				Autorizado = True

			Case "Incluir"


				Autorizado = True

			Case "Alterar"

				Autorizado = True

			Case "Excluir"

				Autorizado = True

			Case "Imprimir"


				Autorizado = True

			Case Else

				' An action name that does not match exactly, for example a misspelled one,
				' reaches this branch and throws with the action name in the message.
				Throw New ErroGenericoException($"O usuário não tem permissão para modulo  : {dsMetodo & " procure o suporte técnico"}")

		End Select

		Return Autorizado

	End Function

#End Region

#Region "Métodos não DataBase"

	''' <summary>
	''' Event that carries a progress text for receivable processing to subscribers of this
	''' instance.
	''' </summary>
	Public Event AndamentoRecebivelCartao(ByVal DsAndamento As String)

	''' <summary>
	''' Opens the connection, delegates to _conciliacaoRecebimento for the user and date range, and
	''' closes the connection again in its Finally block.
	''' </summary>
	Public Function ConciliacaoRecebimento(ByVal CdPessoaUsuaria As Integer,
		   ByVal DtInicial As Date, ByVal DtFinal As Date) As List(Of ConciliacaoRecebimentoVO)

		Try
			BDados.AbrirConexao()
			Return _conciliacaoRecebimento(CdPessoaUsuaria,
		   DtInicial, DtFinal)
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try

	End Function

	''' <summary>
	''' Builds the reconciliation report, one ConciliacaoRecebimentoVO per row the DAL returns for
	''' the user and date range. It runs no permission check and expects the connection to be open
	''' already.
	''' </summary>
	Public Function _conciliacaoRecebimento(ByVal CdPessoaUsuaria As Integer,
			   ByVal DtInicial As Date, ByVal DtFinal As Date) As List(Of ConciliacaoRecebimentoVO)

		Dim oRecebivelCartaoDAL As IRecebivelCartaoDAL = FabricaDeDados.FabricarRecebivelCartaoDAL
		Dim odatareader As DbDataReader = Nothing
		Dim listaConciliacaoRecebimentoVO As New List(Of ConciliacaoRecebimentoVO)

		Try

			' The DAL receives DtInicial and DtFinal unchanged. How the range is bounded and
			' grouped by day is decided by the DAL query, and this method only maps what it
			' returns.
			odatareader = oRecebivelCartaoDAL._conciliacaoRecebimento(BDados,
														CdPessoaUsuaria,
														   DtInicial, DtFinal)
			Do While odatareader.Read

				Dim oConciliacaoRecebimentoVO As New ConciliacaoRecebimentoVO

				With oConciliacaoRecebimentoVO

					' Uses the same DBNull rule as the receivable mapping: a null day or amount
					' assigns Nothing, and any other value is converted with CInt or CDec.
					If Not IsDBNull(odatareader.Item("No_Dia")) Then
						.NoDia = CInt(odatareader.Item("No_Dia"))
					Else
						.NoDia = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Vl_Recebivel")) Then
						.VlRecebivel = CDec(odatareader.Item("Vl_Recebivel"))
					Else
						.VlRecebivel = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Vl_RecebivelNaoRecebido")) Then
						.VlRecebivelNaoRecebido = CDec(odatareader.Item("Vl_RecebivelNaoRecebido"))
					Else
						.VlRecebivelNaoRecebido = Nothing
					End If
					If Not IsDBNull(odatareader.Item("Vl_RecebimentoSemRecebivel")) Then
						.VlRecebimentoSemRecebivel = CDec(odatareader.Item("Vl_RecebimentoSemRecebivel"))
					Else
						.VlRecebimentoSemRecebivel = Nothing
					End If

				End With

				listaConciliacaoRecebimentoVO.Add(oConciliacaoRecebimentoVO)

			Loop

		Catch ex As Exception

			Throw ex

		Finally

			' This Finally block closes the connection even though this method did not open it. A
			' caller that opened BDados, such as ConciliacaoRecebimento, finds it closed once this
			' method returns.
			BDados.FecharConexao()

			If odatareader IsNot Nothing Then

				odatareader.Close()

			End If

		End Try

		Return listaConciliacaoRecebimentoVO

	End Function

#End Region

#End Region

End Class
