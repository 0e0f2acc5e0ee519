' Reads, writes and links payment records. Reads go through the IPagamentoDAL that FabricaDeDados
' supplies and become PagamentoBO objects. Writes go through the BOs' own _salvar, _incluir,
' _alterar and _excluir methods, each bound to this class's BancoDeDados through DefinirBDados.
' Each instance holds one BancoDeDados and one UsuarioVO from construction. Public methods open
' the connection and close it in Finally, while the Friend _consultar and _obter expect the caller
' to have it open already. The expense-payment methods pair a payment with cash-book or
' bank-account entries inside TransactionScope blocks, and the private Gerar methods build the
' fixed-width lines of a CNAB240 remittance file.
Imports BriviLio.Valor.Comum

''' <summary>
''' Each data method runs _acessoPermitido, with the method's name, before it touches the DAL or a
''' BO.
''' </summary>
Public Class PagamentoBP


	''' <summary>
	''' Set only by a constructor. Every PagamentoBO built here receives this instance through New
	''' PagamentoBO(BDados) or DefinirBDados, so the BOs work through the same connection object
	''' that this class opens and closes.
	''' </summary>
	Private _BDados As BancoDeDados
	Public Sub New()
		' Always throws, so an instance can only come from the module constructor or the Friend
		' constructor that takes a BancoDeDados.
		Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe PagamentoBP sem informar o módulo do Sistema")
	End Sub

	Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
		MyBase.New()
		' Each listed module gets its own BancoDeDados built with that same module and an empty
		' second argument; for example, FIN yields New BancoDeDados(FIN, ""). A module value that
		' is not listed leaves _BDados as Nothing, and the first BDados.AbrirConexao call then
		' raises a NullReferenceException.
		Select Case NoModuloSistema
			Case Enumerador.ModuloSistema.ADM
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.ADM, "")
			Case Enumerador.ModuloSistema.CAD
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.CAD, "")
			Case Enumerador.ModuloSistema.FIN
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.FIN, "")
			Case Enumerador.ModuloSistema.FAT
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.FAT, "")
			Case Enumerador.ModuloSistema.OFI
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.OFI, "")
			Case Enumerador.ModuloSistema.NFE
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.NFE, "")
			Case Enumerador.ModuloSistema.CTE
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.CTE, "")
			Case Enumerador.ModuloSistema.BOL
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.BOL, "")
			Case Enumerador.ModuloSistema.OFX
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.OFX, "")
			Case Enumerador.ModuloSistema.MDFe
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.MDFe, "")
			Case Enumerador.ModuloSistema.EDOC
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.EDOC, "")
		End Select

		' The stored user is what _acessoPermitido passes to Contexto._obterUsuario and what the
		' factory functions hand to the other BP classes they create.
		_usuarioVO = UsuarioVO
	End Sub

	''' <summary>
	''' Takes the caller's BancoDeDados as it is instead of building one, so both objects open and
	''' close the same connection.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
		MyBase.New()
		_BDados = BDados
		_usuarioVO = UsuarioVO
	End Sub

	Public ReadOnly Property BDados() As BancoDeDados
		Get
			Return _BDados
		End Get
	End Property


	''' <summary>
	''' Written only by the constructors; the usuarioVO property exposes it read-only.
	''' </summary>
	Private _usuarioVO As UsuarioVO
	Public ReadOnly Property usuarioVO() As UsuarioVO
		Get
			Return _usuarioVO
		End Get
	End Property

	Public Event AndamentoPagamento(ByVal DsAndamento As String)


	''' <summary>
	''' Returns every row the DAL yields for the two codes. Both default to 0, and how the DAL
	''' treats a 0 filter is decided there. When no row matches the result is an empty list, never
	''' Nothing.
	''' </summary>
	Public Function Consultar(Optional ByVal CdPagamento As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of PagamentoBO)
		Dim _Dao As IPagamentoDAL
		_Dao = FabricaDeDados.FabricarPagamentoDAL
		Dim dr As Common.DbDataReader = Nothing
		Dim lstPagamentoBO As List(Of PagamentoBO) = New List(Of PagamentoBO)

		Try
			' The connection is opened before the permission check because _acessoPermitido loads
			' the user through BDados.
			BDados.AbrirConexao()
			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If
			dr = _Dao._consultar(BDados, CdPagamento, CdPessoaUsuaria)

			' Each row becomes a new PagamentoBO bound to BDados, so later DefinirBDados or save
			' calls on it use this class's connection.
			Do While dr.Read
				Dim PagamentoBO As New PagamentoBO(BDados)

				With PagamentoBO
					' Each column follows one rule. DBNull becomes Nothing (the type's default for
					' value-typed properties), and text columns such as Ds_PagamentoPor fall back
					' to String.Empty. The same column list and defaults are repeated in Obter,
					' _consultar and _obter, so a column change must be made in all four.
					If dr.Item("Cd_Pagamento") IsNot DBNull.Value Then
						.CdPagamento = dr.Item("Cd_Pagamento")
					Else
						.CdPagamento = Nothing
					End If
					If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
						.CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria")
					Else
						.CdPessoaUsuaria = Nothing
					End If
					If dr.Item("Dt_Pagamento") IsNot DBNull.Value Then
						.DtPagamento = dr.Item("Dt_Pagamento")
					Else
						.DtPagamento = Nothing
					End If
					If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
						.IcSincronizado = dr.Item("Ic_Sincronizado")
					Else
						.IcSincronizado = Nothing
					End If
					If dr.Item("No_PagamentoDe") IsNot DBNull.Value Then
						.NoPagamentoDe = dr.Item("No_PagamentoDe")
					Else
						.NoPagamentoDe = Nothing
					End If
					If dr.Item("No_PagamentoPor") IsNot DBNull.Value Then
						.NoPagamentoPor = dr.Item("No_PagamentoPor")
					Else
						.NoPagamentoPor = Nothing
					End If
					If dr.Item("Vl_MoraOuMulta") IsNot DBNull.Value Then
						.VlMoraOuMulta = dr.Item("Vl_MoraOuMulta")
					Else
						.VlMoraOuMulta = Nothing
					End If
					If dr.Item("Vl_Pagamento") IsNot DBNull.Value Then
						.VlPagamento = dr.Item("Vl_Pagamento")
					Else
						.VlPagamento = Nothing
					End If
					If dr.Item("Vl_Principal") IsNot DBNull.Value Then
						.VlPrincipal = dr.Item("Vl_Principal")
					Else
						.VlPrincipal = Nothing
					End If
					If dr.Item("Ds_PagamentoPor") IsNot DBNull.Value Then
						.DsPagamentoPor = dr.Item("Ds_PagamentoPor")
					Else
						.DsPagamentoPor = String.Empty
					End If
					If dr.Item("Ds_PagamentoDe") IsNot DBNull.Value Then
						.DsPagamentoDe = dr.Item("Ds_PagamentoDe")
					Else
						.DsPagamentoDe = String.Empty
					End If
					If dr.Item("Cd_Pessoa") IsNot DBNull.Value Then
						.CdPessoa = dr.Item("Cd_Pessoa")
					Else
						.CdPessoa = Nothing
					End If
					If dr.Item("Nm_Pessoa") IsNot DBNull.Value Then
						.NmPessoa = dr.Item("Nm_Pessoa")
					Else
						.NmPessoa = String.Empty
					End If
					If dr.Item("Cd_FolhaDePagamento") IsNot DBNull.Value Then
						.CdFolhaDePagamento = dr.Item("Cd_FolhaDePagamento")
					Else
						.CdFolhaDePagamento = Nothing
					End If
					If dr.Item("No_ContasAPagar") IsNot DBNull.Value Then
						.NoContasAPagar = dr.Item("No_ContasAPagar")
					Else
						.NoContasAPagar = Nothing
					End If
					If dr.Item("Cd_Agencia") IsNot DBNull.Value Then
						.CdAgencia = dr.Item("Cd_Agencia")
					Else
						.CdAgencia = Nothing
					End If
					' An empty string counts as missing here as well as DBNull. A row with
					' Dv_Agencia "" gives DvAgencia Nothing, and "7" gives "7". AndAlso stops
					' before the string comparison when the value is DBNull.
					If dr.Item("Dv_Agencia") IsNot DBNull.Value AndAlso Not dr.Item("Dv_Agencia") = String.Empty Then
						.DvAgencia = dr.Item("Dv_Agencia")
					Else
						.DvAgencia = Nothing
					End If
					If dr.Item("Cd_Conta") IsNot DBNull.Value Then
						.CdConta = dr.Item("Cd_Conta")
					Else
						.CdConta = Nothing
					End If
					If dr.Item("Dv_Conta") IsNot DBNull.Value AndAlso Not dr.Item("Dv_Conta") = String.Empty Then
						.DvConta = dr.Item("Dv_Conta")
					Else
						.DvConta = Nothing
					End If
					If dr.Item("FuncionarioCd_Banco") IsNot DBNull.Value Then
						.FuncionarioCdBanco = dr.Item("FuncionarioCd_Banco")
					Else
						.FuncionarioCdBanco = Nothing
					End If
					If dr.Item("FuncionarioCd_Agencia") IsNot DBNull.Value Then
						' The Funcionario agency and account columns fall back to String.Empty,
						' while their check-digit columns fall back to Nothing. Keep these
						' per-column defaults in step with the other mapping blocks.
						.FuncionarioCdAgencia = dr.Item("FuncionarioCd_Agencia")
					Else
						.FuncionarioCdAgencia = String.Empty
					End If
					If dr.Item("FuncionarioDv_Agencia") IsNot DBNull.Value Then
						.FuncionarioDvAgencia = dr.Item("FuncionarioDv_Agencia")
					Else
						.FuncionarioDvAgencia = Nothing
					End If
					If dr.Item("FuncionarioCd_Conta") IsNot DBNull.Value Then
						.FuncionarioCdConta = dr.Item("FuncionarioCd_Conta")
					Else
						.FuncionarioCdConta = String.Empty
					End If
					If dr.Item("FuncionarioDv_Conta") IsNot DBNull.Value Then
						.FuncionarioDvConta = dr.Item("FuncionarioDv_Conta")
					Else
						.FuncionarioDvConta = Nothing
					End If
					If dr.Item("Ds_ConvenioNoBanco") IsNot DBNull.Value Then
						.DsConvenioNoBanco = dr.Item("Ds_ConvenioNoBanco")
					Else
						.DsConvenioNoBanco = String.Empty
					End If
					If dr.Item("No_CheckSum") IsNot DBNull.Value Then
						.NoCheckSum = dr.Item("No_CheckSum")
					Else
						.NoCheckSum = Nothing
					End If
				End With
				lstPagamentoBO.Add(PagamentoBO)
			Loop

		Catch ex As Exception
			Throw ex
		Finally
			' Runs after success and failure alike. The reader is closed only if the DAL call got
			' far enough to assign it.
			BDados.FecharConexao()
			If Not dr Is Nothing Then dr.Close()
		End Try
		Return lstPagamentoBO
	End Function
	''' <summary>
	''' Returns the first row for the pair of codes, or Nothing when the DAL yields no row. Further
	''' rows, if any, are not read.
	''' </summary>
	Public Function Obter(ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer) As PagamentoBO
		' Rejects the call before any connection is opened when both codes are 0. One non-zero
		' code is enough to pass, so (0, 5) proceeds to the DAL.
		If CdPagamento = 0 And CdPessoaUsuaria = 0 Then
			Throw New Exception("Erro na consulta da Pagamento, não foi informado o código para pesquisa")
		End If

		Dim _Dao As IPagamentoDAL
		_Dao = FabricaDeDados.FabricarPagamentoDAL
		Dim dr As Common.DbDataReader
		Dim PagamentoBO As PagamentoBO = Nothing
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If
			dr = _Dao._obter(BDados, CdPagamento, CdPessoaUsuaria)
			' If is used instead of Do While, so only the first row is ever mapped.
			If dr.Read Then
				PagamentoBO = New PagamentoBO(BDados)
				With PagamentoBO
					If dr.Item("Cd_Pagamento") IsNot DBNull.Value Then
						.CdPagamento = dr.Item("Cd_Pagamento")
					Else
						.CdPagamento = Nothing
					End If
					If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
						.CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria")
					Else
						.CdPessoaUsuaria = Nothing
					End If
					If dr.Item("Dt_Pagamento") IsNot DBNull.Value Then
						.DtPagamento = dr.Item("Dt_Pagamento")
					Else
						.DtPagamento = Nothing
					End If
					If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
						.IcSincronizado = dr.Item("Ic_Sincronizado")
					Else
						.IcSincronizado = Nothing
					End If
					If dr.Item("No_PagamentoDe") IsNot DBNull.Value Then
						.NoPagamentoDe = dr.Item("No_PagamentoDe")
					Else
						.NoPagamentoDe = Nothing
					End If
					If dr.Item("No_PagamentoPor") IsNot DBNull.Value Then
						.NoPagamentoPor = dr.Item("No_PagamentoPor")
					Else
						.NoPagamentoPor = Nothing
					End If
					If dr.Item("Vl_MoraOuMulta") IsNot DBNull.Value Then
						.VlMoraOuMulta = dr.Item("Vl_MoraOuMulta")
					Else
						.VlMoraOuMulta = Nothing
					End If
					If dr.Item("Vl_Pagamento") IsNot DBNull.Value Then
						.VlPagamento = dr.Item("Vl_Pagamento")
					Else
						.VlPagamento = Nothing
					End If
					If dr.Item("Vl_Principal") IsNot DBNull.Value Then
						.VlPrincipal = dr.Item("Vl_Principal")
					Else
						.VlPrincipal = Nothing
					End If
					If dr.Item("Ds_PagamentoPor") IsNot DBNull.Value Then
						.DsPagamentoPor = dr.Item("Ds_PagamentoPor")
					Else
						.DsPagamentoPor = String.Empty
					End If
					If dr.Item("Ds_PagamentoDe") IsNot DBNull.Value Then
						.DsPagamentoDe = dr.Item("Ds_PagamentoDe")
					Else
						.DsPagamentoDe = String.Empty
					End If
					If dr.Item("Cd_Pessoa") IsNot DBNull.Value Then
						.CdPessoa = dr.Item("Cd_Pessoa")
					Else
						.CdPessoa = Nothing
					End If
					If dr.Item("Nm_Pessoa") IsNot DBNull.Value Then
						.NmPessoa = dr.Item("Nm_Pessoa")
					Else
						.NmPessoa = String.Empty
					End If
					If dr.Item("Cd_FolhaDePagamento") IsNot DBNull.Value Then
						.CdFolhaDePagamento = dr.Item("Cd_FolhaDePagamento")
					Else
						.CdFolhaDePagamento = Nothing
					End If
					If dr.Item("No_ContasAPagar") IsNot DBNull.Value Then
						.NoContasAPagar = dr.Item("No_ContasAPagar")
					Else
						.NoContasAPagar = Nothing
					End If
					If dr.Item("Cd_Agencia") IsNot DBNull.Value Then
						.CdAgencia = dr.Item("Cd_Agencia")
					Else
						.CdAgencia = Nothing
					End If
					If dr.Item("Dv_Agencia") IsNot DBNull.Value AndAlso Not dr.Item("Dv_Agencia") = String.Empty Then
						.DvAgencia = dr.Item("Dv_Agencia")
					Else
						.DvAgencia = Nothing
					End If
					If dr.Item("Cd_Conta") IsNot DBNull.Value Then
						.CdConta = dr.Item("Cd_Conta")
					Else
						.CdConta = Nothing
					End If
					If dr.Item("Dv_Conta") IsNot DBNull.Value AndAlso Not dr.Item("Dv_Conta") = String.Empty Then
						.DvConta = dr.Item("Dv_Conta")
					Else
						.DvConta = Nothing
					End If
					If dr.Item("FuncionarioCd_Banco") IsNot DBNull.Value Then
						.FuncionarioCdBanco = dr.Item("FuncionarioCd_Banco")
					Else
						.FuncionarioCdBanco = Nothing
					End If
					If dr.Item("FuncionarioCd_Agencia") IsNot DBNull.Value Then
						.FuncionarioCdAgencia = dr.Item("FuncionarioCd_Agencia")
					Else
						.FuncionarioCdAgencia = String.Empty
					End If
					If dr.Item("FuncionarioDv_Agencia") IsNot DBNull.Value Then
						.FuncionarioDvAgencia = dr.Item("FuncionarioDv_Agencia")
					Else
						.FuncionarioDvAgencia = Nothing
					End If
					If dr.Item("FuncionarioCd_Conta") IsNot DBNull.Value Then
						.FuncionarioCdConta = dr.Item("FuncionarioCd_Conta")
					Else
						.FuncionarioCdConta = String.Empty
					End If
					If dr.Item("FuncionarioDv_Conta") IsNot DBNull.Value Then
						.FuncionarioDvConta = dr.Item("FuncionarioDv_Conta")
					Else
						.FuncionarioDvConta = Nothing
					End If
					If dr.Item("Ds_ConvenioNoBanco") IsNot DBNull.Value Then
						.DsConvenioNoBanco = dr.Item("Ds_ConvenioNoBanco")
					Else
						.DsConvenioNoBanco = String.Empty
					End If
					If dr.Item("No_CheckSum") IsNot DBNull.Value Then
						.NoCheckSum = dr.Item("No_CheckSum")
					Else
						.NoCheckSum = Nothing
					End If
				End With
			End If
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
			' dr starts as Nothing, so when _acessoPermitido or the DAL throws before it is
			' assigned, Close is skipped.
			If Not dr Is Nothing Then dr.Close()
		End Try
		Return PagamentoBO
	End Function

	''' <summary>
	''' Same mapping as Consultar, but this method never opens or closes the connection. It is meant
	''' for callers that already hold BDados open, for example inside their own TransactionScope.
	''' _acessoPermitido also uses BDados in whatever state the caller left it.
	''' </summary>
	Friend Function _consultar(Optional ByVal CdPagamento As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of PagamentoBO)
		Dim _Dao As IPagamentoDAL
		_Dao = FabricaDeDados.FabricarPagamentoDAL
		Dim dr As Common.DbDataReader = Nothing
		Dim lstPagamentoBO As List(Of PagamentoBO) = New List(Of PagamentoBO)

		Try
			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If
			dr = _Dao._consultar(BDados, CdPagamento, CdPessoaUsuaria)

			Do While dr.Read
				Dim PagamentoBO As New PagamentoBO(BDados)

				With PagamentoBO
					If dr.Item("Cd_Pagamento") IsNot DBNull.Value Then
						.CdPagamento = dr.Item("Cd_Pagamento")
					Else
						.CdPagamento = Nothing
					End If
					If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
						.CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria")
					Else
						.CdPessoaUsuaria = Nothing
					End If
					If dr.Item("Dt_Pagamento") IsNot DBNull.Value Then
						.DtPagamento = dr.Item("Dt_Pagamento")
					Else
						.DtPagamento = Nothing
					End If
					If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
						.IcSincronizado = dr.Item("Ic_Sincronizado")
					Else
						.IcSincronizado = Nothing
					End If
					If dr.Item("No_PagamentoDe") IsNot DBNull.Value Then
						.NoPagamentoDe = dr.Item("No_PagamentoDe")
					Else
						.NoPagamentoDe = Nothing
					End If
					If dr.Item("No_PagamentoPor") IsNot DBNull.Value Then
						.NoPagamentoPor = dr.Item("No_PagamentoPor")
					Else
						.NoPagamentoPor = Nothing
					End If
					If dr.Item("Vl_MoraOuMulta") IsNot DBNull.Value Then
						.VlMoraOuMulta = dr.Item("Vl_MoraOuMulta")
					Else
						.VlMoraOuMulta = Nothing
					End If
					If dr.Item("Vl_Pagamento") IsNot DBNull.Value Then
						.VlPagamento = dr.Item("Vl_Pagamento")
					Else
						.VlPagamento = Nothing
					End If
					If dr.Item("Vl_Principal") IsNot DBNull.Value Then
						.VlPrincipal = dr.Item("Vl_Principal")
					Else
						.VlPrincipal = Nothing
					End If
					If dr.Item("Ds_PagamentoPor") IsNot DBNull.Value Then
						.DsPagamentoPor = dr.Item("Ds_PagamentoPor")
					Else
						.DsPagamentoPor = String.Empty
					End If
					If dr.Item("Ds_PagamentoDe") IsNot DBNull.Value Then
						.DsPagamentoDe = dr.Item("Ds_PagamentoDe")
					Else
						.DsPagamentoDe = String.Empty
					End If
					If dr.Item("Cd_Pessoa") IsNot DBNull.Value Then
						.CdPessoa = dr.Item("Cd_Pessoa")
					Else
						.CdPessoa = Nothing
					End If
					If dr.Item("Nm_Pessoa") IsNot DBNull.Value Then
						.NmPessoa = dr.Item("Nm_Pessoa")
					Else
						.NmPessoa = String.Empty
					End If
					If dr.Item("Cd_FolhaDePagamento") IsNot DBNull.Value Then
						.CdFolhaDePagamento = dr.Item("Cd_FolhaDePagamento")
					Else
						.CdFolhaDePagamento = Nothing
					End If
					If dr.Item("No_ContasAPagar") IsNot DBNull.Value Then
						.NoContasAPagar = dr.Item("No_ContasAPagar")
					Else
						.NoContasAPagar = Nothing
					End If
					If dr.Item("Cd_Agencia") IsNot DBNull.Value Then
						.CdAgencia = dr.Item("Cd_Agencia")
					Else
						.CdAgencia = Nothing
					End If
					If dr.Item("Dv_Agencia") IsNot DBNull.Value AndAlso Not dr.Item("Dv_Agencia") = String.Empty Then
						.DvAgencia = dr.Item("Dv_Agencia")
					Else
						.DvAgencia = Nothing
					End If
					If dr.Item("Cd_Conta") IsNot DBNull.Value Then
						.CdConta = dr.Item("Cd_Conta")
					Else
						.CdConta = Nothing
					End If
					If dr.Item("Dv_Conta") IsNot DBNull.Value AndAlso Not dr.Item("Dv_Conta") = String.Empty Then
						.DvConta = dr.Item("Dv_Conta")
					Else
						.DvConta = Nothing
					End If
					If dr.Item("FuncionarioCd_Banco") IsNot DBNull.Value Then
						.FuncionarioCdBanco = dr.Item("FuncionarioCd_Banco")
					Else
						.FuncionarioCdBanco = Nothing
					End If
					If dr.Item("FuncionarioCd_Agencia") IsNot DBNull.Value Then
						.FuncionarioCdAgencia = dr.Item("FuncionarioCd_Agencia")
					Else
						.FuncionarioCdAgencia = String.Empty
					End If
					If dr.Item("FuncionarioDv_Agencia") IsNot DBNull.Value Then
						.FuncionarioDvAgencia = dr.Item("FuncionarioDv_Agencia")
					Else
						.FuncionarioDvAgencia = Nothing
					End If
					If dr.Item("FuncionarioCd_Conta") IsNot DBNull.Value Then
						.FuncionarioCdConta = dr.Item("FuncionarioCd_Conta")
					Else
						.FuncionarioCdConta = String.Empty
					End If
					If dr.Item("FuncionarioDv_Conta") IsNot DBNull.Value Then
						.FuncionarioDvConta = dr.Item("FuncionarioDv_Conta")
					Else
						.FuncionarioDvConta = Nothing
					End If
					If dr.Item("Ds_ConvenioNoBanco") IsNot DBNull.Value Then
						.DsConvenioNoBanco = dr.Item("Ds_ConvenioNoBanco")
					Else
						.DsConvenioNoBanco = String.Empty
					End If
					If dr.Item("No_CheckSum") IsNot DBNull.Value Then
						.NoCheckSum = dr.Item("No_CheckSum")
					Else
						.NoCheckSum = Nothing
					End If
				End With
				lstPagamentoBO.Add(PagamentoBO)
			Loop

		Catch ex As Exception
			Throw ex
		Finally
			' Only the reader is closed; the connection stays open for the caller.
			If Not dr Is Nothing Then dr.Close()
		End Try
		Return lstPagamentoBO
	End Function
	''' <summary>
	''' Connection-neutral counterpart of Obter. It has the same both-zero guard and the same
	''' first-row-only mapping, and it leaves BDados open.
	''' </summary>
	Friend Function _obter(ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer) As PagamentoBO
		If CdPagamento = 0 And CdPessoaUsuaria = 0 Then
			Throw New Exception("Erro na consulta da Pagamento, não foi informado o código para pesquisa")
		End If

		Dim _Dao As IPagamentoDAL
		_Dao = FabricaDeDados.FabricarPagamentoDAL
		Dim dr As Common.DbDataReader
		Dim PagamentoBO As PagamentoBO = Nothing
		Try
			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If
			dr = _Dao._obter(BDados, CdPagamento, CdPessoaUsuaria)
			If dr.Read Then
				PagamentoBO = New PagamentoBO(BDados)
				With PagamentoBO
					If dr.Item("Cd_Pagamento") IsNot DBNull.Value Then
						.CdPagamento = dr.Item("Cd_Pagamento")
					Else
						.CdPagamento = Nothing
					End If
					If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
						.CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria")
					Else
						.CdPessoaUsuaria = Nothing
					End If
					If dr.Item("Dt_Pagamento") IsNot DBNull.Value Then
						.DtPagamento = dr.Item("Dt_Pagamento")
					Else
						.DtPagamento = Nothing
					End If
					If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
						.IcSincronizado = dr.Item("Ic_Sincronizado")
					Else
						.IcSincronizado = Nothing
					End If
					If dr.Item("No_PagamentoDe") IsNot DBNull.Value Then
						.NoPagamentoDe = dr.Item("No_PagamentoDe")
					Else
						.NoPagamentoDe = Nothing
					End If
					If dr.Item("No_PagamentoPor") IsNot DBNull.Value Then
						.NoPagamentoPor = dr.Item("No_PagamentoPor")
					Else
						.NoPagamentoPor = Nothing
					End If
					If dr.Item("Vl_MoraOuMulta") IsNot DBNull.Value Then
						.VlMoraOuMulta = dr.Item("Vl_MoraOuMulta")
					Else
						.VlMoraOuMulta = Nothing
					End If
					If dr.Item("Vl_Pagamento") IsNot DBNull.Value Then
						.VlPagamento = dr.Item("Vl_Pagamento")
					Else
						.VlPagamento = Nothing
					End If
					If dr.Item("Vl_Principal") IsNot DBNull.Value Then
						.VlPrincipal = dr.Item("Vl_Principal")
					Else
						.VlPrincipal = Nothing
					End If
					If dr.Item("Ds_PagamentoPor") IsNot DBNull.Value Then
						.DsPagamentoPor = dr.Item("Ds_PagamentoPor")
					Else
						.DsPagamentoPor = String.Empty
					End If
					If dr.Item("Ds_PagamentoDe") IsNot DBNull.Value Then
						.DsPagamentoDe = dr.Item("Ds_PagamentoDe")
					Else
						.DsPagamentoDe = String.Empty
					End If
					If dr.Item("Cd_Pessoa") IsNot DBNull.Value Then
						.CdPessoa = dr.Item("Cd_Pessoa")
					Else
						.CdPessoa = Nothing
					End If
					If dr.Item("Nm_Pessoa") IsNot DBNull.Value Then
						.NmPessoa = dr.Item("Nm_Pessoa")
					Else
						.NmPessoa = String.Empty
					End If
					If dr.Item("Cd_FolhaDePagamento") IsNot DBNull.Value Then
						.CdFolhaDePagamento = dr.Item("Cd_FolhaDePagamento")
					Else
						.CdFolhaDePagamento = Nothing
					End If
					If dr.Item("No_ContasAPagar") IsNot DBNull.Value Then
						.NoContasAPagar = dr.Item("No_ContasAPagar")
					Else
						.NoContasAPagar = Nothing
					End If
					If dr.Item("Cd_Agencia") IsNot DBNull.Value Then
						.CdAgencia = dr.Item("Cd_Agencia")
					Else
						.CdAgencia = Nothing
					End If
					If dr.Item("Dv_Agencia") IsNot DBNull.Value AndAlso Not dr.Item("Dv_Agencia") = String.Empty Then
						.DvAgencia = dr.Item("Dv_Agencia")
					Else
						.DvAgencia = Nothing
					End If
					If dr.Item("Cd_Conta") IsNot DBNull.Value Then
						.CdConta = dr.Item("Cd_Conta")
					Else
						.CdConta = Nothing
					End If
					If dr.Item("Dv_Conta") IsNot DBNull.Value AndAlso Not dr.Item("Dv_Conta") = String.Empty Then
						.DvConta = dr.Item("Dv_Conta")
					Else
						.DvConta = Nothing
					End If
					If dr.Item("FuncionarioCd_Banco") IsNot DBNull.Value Then
						.FuncionarioCdBanco = dr.Item("FuncionarioCd_Banco")
					Else
						.FuncionarioCdBanco = Nothing
					End If
					If dr.Item("FuncionarioCd_Agencia") IsNot DBNull.Value Then
						.FuncionarioCdAgencia = dr.Item("FuncionarioCd_Agencia")
					Else
						.FuncionarioCdAgencia = String.Empty
					End If
					If dr.Item("FuncionarioDv_Agencia") IsNot DBNull.Value Then
						.FuncionarioDvAgencia = dr.Item("FuncionarioDv_Agencia")
					Else
						.FuncionarioDvAgencia = Nothing
					End If
					If dr.Item("FuncionarioCd_Conta") IsNot DBNull.Value Then
						.FuncionarioCdConta = dr.Item("FuncionarioCd_Conta")
					Else
						.FuncionarioCdConta = String.Empty
					End If
					If dr.Item("FuncionarioDv_Conta") IsNot DBNull.Value Then
						.FuncionarioDvConta = dr.Item("FuncionarioDv_Conta")
					Else
						.FuncionarioDvConta = Nothing
					End If
					If dr.Item("Ds_ConvenioNoBanco") IsNot DBNull.Value Then
						.DsConvenioNoBanco = dr.Item("Ds_ConvenioNoBanco")
					Else
						.DsConvenioNoBanco = String.Empty
					End If
					If dr.Item("No_CheckSum") IsNot DBNull.Value Then
						.NoCheckSum = dr.Item("No_CheckSum")
					Else
						.NoCheckSum = Nothing
					End If
				End With
			End If
		Catch ex As Exception
			Throw ex
		Finally
			If Not dr Is Nothing Then dr.Close()
		End Try
		Return PagamentoBO
	End Function
	''' <summary>
	''' Saves, in one new transaction, only the list items whose FoiAtualizado is set. A list of
	''' three with one changed item makes a single _salvar call, and an empty list completes the
	''' scope without writing.
	''' </summary>
	Public Sub Salvar(ByRef PagamentoBO As List(Of PagamentoBO))
		Try
			BDados.AbrirConexao()
			' The permission check runs on a short-lived connection. Closing it afterwards makes
			' the reopen inside the Using happen while the new scope's ambient transaction is
			' current.
			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			End If
			BDados.FecharConexao()
			' RequiresNew gives this save a transaction of its own, separate from any scope the
			' caller may already have open.
			Using txEscopo As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				For Each PagamentoBO_ In PagamentoBO
					If PagamentoBO_.FoiAtualizado Then
						' Binding comes first so that _salvar works through this class's
						' connection, including for items read by another BP instance.
						PagamentoBO_.DefinirBDados(BDados)
						PagamentoBO_._salvar()
					End If
				Next
				' Reached only after every item has been saved. An exception from any _salvar
				' skips Complete, and disposing the scope then commits none of this call's writes.
				txEscopo.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			' Runs after the scope has been disposed, whether it committed or not.
			BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Saves the single BO unconditionally; there is no FoiAtualizado filter here, unlike the list
	''' overload.
	''' </summary>
	Public Sub Salvar(ByRef PagamentoBO As PagamentoBO)
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			End If
			BDados.FecharConexao()
			Using txEscopo As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				PagamentoBO.DefinirBDados(BDados)
				PagamentoBO._salvar()
				txEscopo.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Requires the Alterar permission and returns an empty PagamentoBO already bound to BDados.
	''' Finally closes the connection even though Return is inside the Try.
	''' </summary>
	Public Function Novo() As PagamentoBO
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			End If
			Return New PagamentoBO(BDados)
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function
	''' <summary>
	''' Returns whatever Pagamento._incluir returns. No TransactionScope is created here, so the
	''' insert runs in any transaction the caller already has.
	''' </summary>
	Public Function Incluir(ByRef Pagamento As PagamentoBO) As Integer
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Incluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
			End If

			Pagamento.DefinirBDados(BDados)
			Return Pagamento._incluir()
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function

	''' <summary>
	''' Checks the Alterar permission and updates through Pagamento._alterar on this class's
	''' connection, with no TransactionScope of its own.
	''' </summary>
	Public Sub Alterar(ByRef Pagamento As PagamentoBO)
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			End If
			Pagamento.DefinirBDados(BDados)
			Pagamento._alterar()
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Deletes every item, with no FoiAtualizado filter, inside one RequiresNew scope. A failure on
	''' any item leaves the scope uncompleted, so none of the deletions in this call are committed.
	''' </summary>
	Public Sub Excluir(ByRef PagamentoBO As List(Of PagamentoBO), Optional ByVal IcSincronizando As Boolean = False)
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Excluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			End If
			BDados.FecharConexao()
			Using txEscopo As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				For Each PagamentoBO_ In PagamentoBO
					PagamentoBO_.DefinirBDados(BDados)
					PagamentoBO_._excluir()
				Next
				txEscopo.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Single-item form of the list overload: the same permission check, the same close-then-reopen
	''' around a RequiresNew scope, and one _excluir.
	''' </summary>
	Public Sub Excluir(ByRef PagamentoBO As PagamentoBO, Optional ByVal IcSincronizando As Boolean = False)
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Excluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			End If
			BDados.FecharConexao()
			Using txEscopo As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				PagamentoBO.DefinirBDados(BDados)
				PagamentoBO._excluir()
				txEscopo.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Each call builds a new PagamentoBP for the ADM module with this user. Through the module
	''' constructor it gets its own BancoDeDados rather than _BDados, so two calls give two
	''' independent instances and connections.
	''' </summary>
	Public Function _PagamentoBP() As PagamentoBP
		Return New PagamentoBP(Enumerador.ModuloSistema.ADM, usuarioVO)
	End Function

	''' <summary>
	''' Same pattern as _PagamentoBP: a fresh ADM-module instance per call, carrying this class's
	''' user.
	''' </summary>
	Public Function _PagamentoPorCaixaBP() As PagamentoPorCaixaBP
		Return New PagamentoPorCaixaBP(Enumerador.ModuloSistema.ADM, usuarioVO)
	End Function

	Public Function _PagamentoPorLanCcBancariaBP() As PagamentoPorLanCcBancariaBP
		Return New PagamentoPorLanCcBancariaBP(Enumerador.ModuloSistema.ADM, usuarioVO)
	End Function

	Public Function _LanCaixaGeralBP() As LanCaixaGeralBP
		Return New LanCaixaGeralBP(Enumerador.ModuloSistema.ADM, usuarioVO)
	End Function

	Public Function _LanCcBancariaBP() As LanCcBancariaBP
		Return New LanCcBancariaBP(Enumerador.ModuloSistema.ADM, usuarioVO)
	End Function

	Public Function _PagamentoDeDespesaBP() As PagamentoDeDespesaBP
		Return New PagamentoDeDespesaBP(Enumerador.ModuloSistema.ADM, usuarioVO)
	End Function

	Public Event ProcessandoPagamento(ByVal DsAndamento As String)

	''' <summary>
	''' Gatekeeper used by the data methods.
	''' </summary>
	Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
		Dim acessoPermitido As Boolean = False
		Dim UsuarioBO As UsuarioBO
		' Loads the user through Contexto on BDados, so the connection must be usable when this
		' runs. Public callers open it first, while _consultar and _obter rely on their own
		' callers.
		UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
		' The five names in the list return True. Any other string, such as "Salvar", throws an
		' ErroGenericoException naming the method, so this function never returns False.
		Select Case dsMetodo
			Case "Consultar"
				acessoPermitido = True
			Case "Incluir"
				acessoPermitido = True
			Case "Alterar"
				acessoPermitido = True
			Case "Excluir"
				acessoPermitido = True
			Case "Impremir"
				acessoPermitido = True
			Case Else
				Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
		End Select
		Return acessoPermitido
	End Function

	''' <summary>
	''' Lists payments through a dedicated DAL query for one user. It fills only eight properties;
	''' every other property keeps the value a new PagamentoBO starts with.
	''' </summary>
	Public Function ConsultarPagamentoQueNaoFoiGeradoArquivoCNAB240FolhaDePagamento(ByVal CdPessoaUsuaria As Integer) As List(Of PagamentoBO)
		Dim _Dao As IPagamentoDAL
		_Dao = FabricaDeDados.FabricarPagamentoDAL
		Dim dr As Common.DbDataReader = Nothing
		Dim lstPagamentoBO As List(Of PagamentoBO) = New List(Of PagamentoBO)

		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If
			' The DAL receives the open BDados and the user code alone; which rows qualify is
			' decided by that query.
			dr = _Dao._consultarPagamentoQueNaoFoiGeradoArquivoCNAB240FolhaDePagamento(BDados, CdPessoaUsuaria)

			Do While dr.Read
				Dim PagamentoBO As New PagamentoBO(BDados)

				With PagamentoBO
					If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
						.CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria")
					Else
						.CdPessoaUsuaria = Nothing
					End If
					If dr.Item("Cd_Pessoa") IsNot DBNull.Value Then
						.CdPessoa = dr.Item("Cd_Pessoa")
					Else
						.CdPessoa = Nothing
					End If
					If dr.Item("Nm_Pessoa") IsNot DBNull.Value Then
						.NmPessoa = dr.Item("Nm_Pessoa")
					Else
						.NmPessoa = String.Empty
					End If
					If dr.Item("Cd_FolhaDePagamento") IsNot DBNull.Value Then
						.CdFolhaDePagamento = dr.Item("Cd_FolhaDePagamento")
					Else
						.CdFolhaDePagamento = Nothing
					End If
					If dr.Item("No_ContasAPagar") IsNot DBNull.Value Then
						.NoContasAPagar = dr.Item("No_ContasAPagar")
					Else
						.NoContasAPagar = Nothing
					End If
					If dr.Item("Cd_Pagamento") IsNot DBNull.Value Then
						.CdPagamento = dr.Item("Cd_Pagamento")
					Else
						.CdPagamento = Nothing
					End If
					If dr.Item("Dt_Pagamento") IsNot DBNull.Value Then
						.DtPagamento = dr.Item("Dt_Pagamento")
					Else
						.DtPagamento = Nothing
					End If
					If dr.Item("Vl_Pagamento") IsNot DBNull.Value Then
						.VlPagamento = dr.Item("Vl_Pagamento")
					Else
						.VlPagamento = Nothing
					End If
				End With
				lstPagamentoBO.Add(PagamentoBO)
			Loop

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
			If Not dr Is Nothing Then dr.Close()
		End Try
		Return lstPagamentoBO
	End Function

	''' <summary>
	''' Builds the 240-character file header line. The total comes to 240 only when CdBanco has
	''' three digits and the company document has at most 14 digits after RetirarMarcadores. Widths: 3 + 4 +
	''' 1 + 9 + 1 + 14 + 20 + 5 + 1 + 12 + 1 + 1 + 30 + 30 + 10 + 1 + 8 + 6 + 6 + 3 + 5 + 20 + 20 +
	''' 29.
	''' </summary>
	Private Function GerarHeaderDoArquivoRemessaCNAB240(ByVal PagamentoBO As PagamentoBO, ByVal ArquivoCNAB240BO As ArquivoCNAB240BO, ByVal LoteArquivoCNAB240BO As LoteArquivoCNAB240BO) As String
		' Any failure below, including the blank-field exceptions, reaches the caller wrapped in a
		' new Exception whose InnerException holds the specific message.
		Try
			Dim detalhe As String
			Dim PessoaBONaoFuncionaria As PessoaBO
			' Loaded through Contexto.EmpresaUsuariaBO with the argument False. A Nothing result
			' stops generation before any text is built.
			PessoaBONaoFuncionaria = Contexto.EmpresaUsuariaBO._obterPessoa(False)
			If PessoaBONaoFuncionaria Is Nothing Then
				Throw New Exception("Não foi possivel obter a Pessoa através da EmpresaUsuaria no arquivo CNAB240 Folha de Pagamento")
			End If

			' ToString adds no padding, so the code is written at its natural width.
			detalhe = PagamentoBO.CdBanco.ToString
			' The literals and the nine blanks are written exactly as they stand. New String("
			' ").PadLeft(9) yields nine spaces.
			detalhe = detalhe & "0000"
			detalhe = detalhe & "0"
			detalhe = detalhe & New String(" ").PadLeft(9, CChar(" "))
			' The payer type is "1" when the document has exactly 11 digits once its separators
			' are removed and "2" otherwise.
			detalhe = detalhe & If(ValidarCampo.RetirarMarcadores(PessoaBONaoFuncionaria.CdCgcCpf).Length = 11, "1", "2")
			' The digits are padded with zeros to 14. Longer input is not cut, because PadLeft
			' only widens and never truncates.
			detalhe = detalhe & ValidarCampo.RetirarMarcadores(PessoaBONaoFuncionaria.CdCgcCpf).PadLeft(14, "0")
			' Padded on the right with spaces to 20. A longer convention code would make the line
			' longer than 240.
			detalhe = detalhe & PagamentoBO.DsConvenioNoBanco.PadRight(20, CChar(" "))
			' The agency is zero-padded to 5, its digit to 1 and the account to 12. PadLeft(1)
			' leaves a two-character digit such as "12" unchanged.
			detalhe = detalhe & PagamentoBO.CdAgencia.ToString.PadLeft(5, "0")
			detalhe = detalhe & PagamentoBO.DvAgencia.ToString.PadLeft(1, "0")
			detalhe = detalhe & PagamentoBO.CdConta.ToString.PadLeft(12, "0")
			' DvConta fills two consecutive one-character positions, the same value twice.
			detalhe = detalhe & PagamentoBO.DvConta.ToString.PadLeft(1, "0")
			detalhe = detalhe & PagamentoBO.DvConta.ToString.PadLeft(1, "0")
			' In Visual Basic a String compared with = Nothing is also equal when it is "", so an
			' empty name throws. A name of only spaces passes and, after Trim, becomes 30 spaces.
			If Not PessoaBONaoFuncionaria.NmPessoa = Nothing Then
				' The steps run in a fixed order: trim, pad to 30, remove accents, then keep the
				' first 30 characters. "Acme" therefore becomes "Acme" followed by 26 spaces, and
				' a 40-character name is cut to its first 30.
				detalhe = detalhe & BriviLio.Valor.Comum.Texto.RemoveAcentos(PessoaBONaoFuncionaria.NmPessoa.Trim.PadRight(30, CChar(" "))).Substring(0, 30)
			Else
				Throw New Exception("O Nome da empresa de código : " & PessoaBONaoFuncionaria.CdPessoa.ToString & " está em branco")
			End If
			' A fixed bank-name literal padded with spaces to 30, followed by ten blanks.
			detalhe = detalhe & "SICOOB".PadRight(30, CChar(" "))
			detalhe = detalhe & New String(" ").PadRight(10, CChar(" "))
			detalhe = detalhe & "1"
			' Now is read at generation time. RetirarMarcadores drops the separators, leaving an
			' eight-character ddMMyyyy date and then a six-character HHmmss time.
			detalhe = detalhe & ValidarCampo.RetirarMarcadores(Format(Now.Date, "dd/MM/yyyy"))
			detalhe = detalhe & ValidarCampo.RetirarMarcadores(Format(Now, "HH:mm:ss"))
			' The lot code is zero-padded to 6.
			detalhe = detalhe & LoteArquivoCNAB240BO.CdLoteArquivoCNAB240.ToString.PadLeft(6, "0")
			' Fixed literals copied as they stand, followed by blank fields of 20, 20 and 29
			' characters.
			detalhe = detalhe & "087"
			detalhe = detalhe & "06250"
			detalhe = detalhe & New String(" ").PadLeft(20, CChar(" "))
			detalhe = detalhe & New String(" ").PadLeft(20, CChar(" "))
			detalhe = detalhe & New String(" ").PadLeft(29, CChar(" "))
			Return detalhe

		Catch ex As Exception
			Throw New Exception("Erro ao gerar Header do arquivo de remessa.", ex)
		End Try
	End Function

	''' <summary>
	''' The widths are 3+4+1+1+2+2+3+1+1+14+20+5+1+12+1+1+30+40+30+5+15+20+5+3+2+2+6+10, which total
	''' 240 when the unpadded fields (bank code, document, convention, DvAgencia, NoImovel) stay
	''' within their widths.
	''' </summary>
	Private Function GerarHeaderLoteRemessaCNAB240(ByVal PagamentoBO As PagamentoBO, ByVal ArquivoCNAB240BO As ArquivoCNAB240BO, ByVal LoteArquivoCNAB240BO As LoteArquivoCNAB240BO) As String
		Try
			Dim detalhe As String
			Dim PessoaBONaoFuncionaria As PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa(False)

			' The company person is required, as in the file header. It also supplies the address
			' fields that this line adds.
			If PessoaBONaoFuncionaria Is Nothing Then
				Throw New Exception("Não foi possivel obter a Pessoa através da EmpresaUsuaria no arquivo CNAB240 Folha de Pagamento")
			End If

			detalhe = PagamentoBO.CdBanco.ToString
			' The file code is zero-padded to 4; for example, 7 becomes "0007".
			detalhe = detalhe & ArquivoCNAB240BO.CdArquivoCNAB240.ToString.PadLeft(4, "0")
			' 1.ToString gives "1", followed by the literal "C".
			detalhe = detalhe & 1.ToString
			detalhe = detalhe & "C"
			' The service type and the entry form are each zero-padded to two characters.
			detalhe = detalhe & LoteArquivoCNAB240BO.NoTipoServico.ToString.PadLeft(2, "0")
			detalhe = detalhe & LoteArquivoCNAB240BO.NoFormaLancamento.ToString.PadLeft(2, "0")
			detalhe = detalhe & "045"
			detalhe = detalhe & New String(" ").PadLeft(1, CChar(" "))
			detalhe = detalhe & If(ValidarCampo.RetirarMarcadores(PessoaBONaoFuncionaria.CdCgcCpf).Length = 11, "1", "2")
			detalhe = detalhe & ValidarCampo.RetirarMarcadores(PessoaBONaoFuncionaria.CdCgcCpf).PadLeft(14, "0")
			detalhe = detalhe & PagamentoBO.DsConvenioNoBanco.PadRight(20, CChar(" "))
			detalhe = detalhe & PagamentoBO.CdAgencia.ToString.PadLeft(5, "0")
			detalhe = detalhe & PagamentoBO.DvAgencia.ToString.PadLeft(1, "0")
			detalhe = detalhe & PagamentoBO.CdConta.ToString.PadLeft(12, "0")
			detalhe = detalhe & PagamentoBO.DvConta.ToString.PadLeft(1, "0")
			detalhe = detalhe & PagamentoBO.DvConta.ToString.PadLeft(1, "0")
			If Not PessoaBONaoFuncionaria.NmPessoa = Nothing Then
				detalhe = detalhe & BriviLio.Valor.Comum.Texto.RemoveAcentos(PessoaBONaoFuncionaria.NmPessoa.Trim.PadRight(30, CChar(" "))).Substring(0, 30)
			Else
				Throw New Exception("O Nome do funcionário de código : " & PessoaBONaoFuncionaria.CdPessoa.ToString & " está em branco")
			End If
			' Forty blanks sit between the company name and the street.
			detalhe = detalhe & New String(" ").PadLeft(40, CChar(" "))
			If Not PessoaBONaoFuncionaria.NmLogradouro = Nothing Then
				' Street: trimmed, padded, stripped of accents and cut to 30, with the same
				' Nothing-or-empty check that makes a blank street throw.
				detalhe = detalhe & BriviLio.Valor.Comum.Texto.RemoveAcentos(PessoaBONaoFuncionaria.NmLogradouro.Trim.PadRight(30, CChar(" "))).Substring(0, 30)
			Else
				Throw New Exception("O Logradouro do funcionário de código : " & PessoaBONaoFuncionaria.CdPessoa.ToString & " está em branco")
			End If
			' The number is zero-padded to 5 and not cut, so a six-digit number would shift every
			' later field.
			detalhe = detalhe & PessoaBONaoFuncionaria.NoImovel.ToString.PadLeft(5, CChar("0"))
			' The complement is optional. When it is Nothing or "", fifteen blanks take its place
			' and no exception is raised.
			If Not PessoaBONaoFuncionaria.DsComplemento = Nothing Then
				detalhe = detalhe & BriviLio.Valor.Comum.Texto.RemoveAcentos(PessoaBONaoFuncionaria.DsComplemento.Trim.PadRight(15, CChar(" "))).Substring(0, 15)
			Else
				detalhe = detalhe & New String(" ").PadRight(15, CChar(" "))
			End If
			If Not PessoaBONaoFuncionaria.NmCidade = Nothing Then
				detalhe = detalhe & BriviLio.Valor.Comum.Texto.RemoveAcentos(PessoaBONaoFuncionaria.NmCidade.Trim.PadRight(20, CChar(" "))).Substring(0, 20)
			Else
				Throw New Exception("O Cidade do funcionário de código : " & PessoaBONaoFuncionaria.CdPessoa.ToString & " está em branco")
			End If
			If Not PessoaBONaoFuncionaria.CdEp = Nothing Then
				' Only the first five digits of the postal code are kept, and the literal "000"
				' follows them. "12345-678" becomes "12345678" and is written as "12345" then
				' "000".
				detalhe = detalhe & ValidarCampo.RetirarMarcadores(PessoaBONaoFuncionaria.CdEp).PadLeft(5, "0").Substring(0, 5)
			Else
				Throw New Exception("O CEP do funcionário de código : " & PessoaBONaoFuncionaria.CdPessoa.ToString & " está em branco")
			End If
			detalhe = detalhe & "000"
			If Not PessoaBONaoFuncionaria.DsSiglaUF = Nothing Then
				' PadLeft puts a space before a one-letter value, while a two-letter state code is
				' written unchanged.
				detalhe = detalhe & PessoaBONaoFuncionaria.DsSiglaUF.PadLeft(2, CChar(" "))
			Else
				Throw New Exception("O UF do funcionário de código : " & PessoaBONaoFuncionaria.CdPessoa.ToString & " está em branco")
			End If
			' The debit-form indicator is zero-padded to 2, followed by six and then ten blanks.
			detalhe = detalhe & LoteArquivoCNAB240BO.NoIndicativoFormaDebito.ToString.PadLeft(2, "0")
			detalhe = detalhe & New String(" ").PadLeft(6, CChar(" "))
			detalhe = detalhe & New String(" ").PadLeft(10, CChar(" "))

			Return detalhe

		Catch ex As Exception
			Throw New Exception("Erro ao gerar HEADER DO LOTE do arquivo de remessa.", ex)
		End Try
	End Function

	''' <summary>
	''' The widths are 3+4+1+5+1+1+2+3+3+5+1+12+1+1+30+20+8+3+15+15+20+8+15+40+2+5+2+3+1+10, which
	''' total 240. The name, amounts and sequence are cut to width, while most codes are only
	''' padded.
	''' </summary>
	Private Function GerarDetalheSegmentoACNAB240(ByVal PagamentoBO As PagamentoBO, ByVal RegistroLoteArquivoCNAB240BO As RegistroLoteArquivoCNAB240BO, ByVal QtSequencialDoRegistroNoLote As Integer) As String
		Try
			Dim detalhe As String
			' CdBanco is converted to text implicitly, with no padding.
			detalhe = PagamentoBO.CdBanco
			detalhe = detalhe & "0001"
			detalhe = detalhe & 3.ToString
			' The sequence is zero-padded to 5 and then cut to its first five characters. 42
			' becomes "00042", and 123456 becomes "12345".
			detalhe = detalhe & QtSequencialDoRegistroNoLote.ToString.PadLeft(5, "0").Substring(0, 5)
			detalhe = detalhe & "A"
			detalhe = detalhe & "0"
			detalhe = detalhe & "00"
			detalhe = detalhe & RegistroLoteArquivoCNAB240BO.NoCamaraCentralizadora.ToString.PadLeft(3, "0")
			' A bank code of 0 is treated as missing and stops the line.
			If RegistroLoteArquivoCNAB240BO.CdBanco <> 0 Then
				detalhe = detalhe & RegistroLoteArquivoCNAB240BO.CdBanco.ToString.PadLeft(3, "0")
			Else
				Throw New Exception("O Banco do funcionário de código : " & RegistroLoteArquivoCNAB240BO.CdPessoa.ToString & " está em branco")
			End If
			detalhe = detalhe & RegistroLoteArquivoCNAB240BO.CdAgencia.ToString.PadLeft(5, "0")
			' Only the first character of the agency digit is used. An empty value makes Substring
			' throw, and the error reaches the caller wrapped by the Catch below.
			detalhe = detalhe & RegistroLoteArquivoCNAB240BO.DvAgencia.ToString.Substring(0, 1)
			' An account of 0 is treated as missing, the same way as a bank code of 0.
			If RegistroLoteArquivoCNAB240BO.CdConta <> 0 Then
				detalhe = detalhe & RegistroLoteArquivoCNAB240BO.CdConta.ToString.PadLeft(12, "0")
			Else
				Throw New Exception("O Conta do funcionário de código : " & RegistroLoteArquivoCNAB240BO.CdPessoa.ToString & " está em branco")
			End If
			' A blank check digit is rejected. The same digit fills both
			' one-character positions that follow the account number.
			If Not String.IsNullOrEmpty(RegistroLoteArquivoCNAB240BO.DvConta) Then
				detalhe = detalhe & RegistroLoteArquivoCNAB240BO.DvConta.Substring(0, 1)
			Else
				Throw New Exception("O Digito da conta do funcionário de código : " & RegistroLoteArquivoCNAB240BO.CdPessoa.ToString & " está em branco")
			End If
			If Not String.IsNullOrEmpty(RegistroLoteArquivoCNAB240BO.DvConta) Then
				detalhe = detalhe & RegistroLoteArquivoCNAB240BO.DvConta.Substring(0, 1)
			Else
				Throw New Exception("O Digito da conta do funcionário de código : " & RegistroLoteArquivoCNAB240BO.CdPessoa.ToString & " está em branco")
			End If
			If Not PagamentoBO.NmPessoa = Nothing Then
				' The payee name is padded and cut to 30 without RemoveAcentos, unlike the names
				' in the two headers.
				detalhe = detalhe & PagamentoBO.NmPessoa.PadRight(30, CChar(" ")).Substring(0, 30)
			Else
				Throw New Exception("O nome do funcionário de código : " & RegistroLoteArquivoCNAB240BO.CdPessoa.ToString & " está em branco")
			End If
			' The payable number is zero-padded to 20 and not cut.
			detalhe = detalhe & PagamentoBO.NoContasAPagar.ToString.PadLeft(20, "0")
			' The date comes from the lot record, not from PagamentoBO, and is written as eight
			' ddMMyyyy characters.
			detalhe = detalhe & ValidarCampo.RetirarMarcadores(Format(RegistroLoteArquivoCNAB240BO.DtPagamento, "dd/MM/yyyy"))
			detalhe = detalhe & "BRL"
			detalhe = detalhe & "000000000000000"
			' The amount is rounded to two decimals and made positive, so -50.25 is written like
			' 50.25. It then goes through RetirarMarcadores, is zero-padded to 15 and keeps its
			' first 15 characters. The "15" argument to Substring converts to the integer 15.
			detalhe = detalhe & ValidarCampo.RetirarMarcadores(Math.Abs(Math.Round(RegistroLoteArquivoCNAB240BO.VlPagamento, 2))).ToString.PadLeft(15, "0").Substring(0, "15")
			detalhe = detalhe & New String(" ").PadLeft(20, CChar(" "))
			' The same date and amount are written a second time, separated from the first pair by
			' 20 blanks.
			detalhe = detalhe & ValidarCampo.RetirarMarcadores(Format(RegistroLoteArquivoCNAB240BO.DtPagamento, "dd/MM/yyyy"))
			detalhe = detalhe & ValidarCampo.RetirarMarcadores(Math.Abs(Math.Round(RegistroLoteArquivoCNAB240BO.VlPagamento, 2))).ToString.PadLeft(15, "0").Substring(0, 15)
			detalhe = detalhe & New String(" ").PadLeft(40, CChar(" "))
			' Writes "06", then NoFinalidade right-aligned in 5 characters padded with spaces,
			' then "PP".
			detalhe = detalhe & 6.ToString.PadLeft(2, "0")
			detalhe = detalhe & RegistroLoteArquivoCNAB240BO.NoFinalidade.ToString.PadLeft(5, CChar(" "))
			detalhe = detalhe & "PP"
			detalhe = detalhe & New String(" ").PadLeft(3, CChar(" "))
			detalhe = detalhe & 0.ToString
			detalhe = detalhe & New String(" ").PadLeft(10, CChar(" "))
			Return detalhe

		Catch ex As Exception
			Throw New Exception("Erro ao gerar HEADER DO LOTE do arquivo de remessa.", ex)
		End Try
	End Function

	''' <summary>
	''' The widths are 3+4+1+5+1+3+1+14+30+5+15+15+20+5+3+2+8+15+60+15+1+6+8, which total 240. The
	''' payee's document and address come from a PessoaBO loaded by PagamentoBO.CdPessoa.
	''' </summary>
	Private Function GerarDetalheSegmentoBCNAB240(ByVal PagamentoBO As PagamentoBO, ByVal RegistroLoteArquivoCNAB240BO As RegistroLoteArquivoCNAB240BO, ByVal QtSequencialDoRegistroNoLote As Integer) As String
		Try
			Dim PessoaBONaoFuncionaria As New PessoaBO(BDados)
			Dim UFBO As New UFBO(BDados)
			Dim CidadeBO As CidadeBO
			' The comparison with Nothing treats a zero code as absent. In that case no lookup
			' runs and the person's fields stay as a new PessoaBO leaves them, so the blank checks
			' below decide whether the line can be built.
			If PagamentoBO.CdPessoa <> Nothing Then
				With PessoaBONaoFuncionaria
					.CdPessoa = PagamentoBO.CdPessoa
					._consultar()
				End With
				If PessoaBONaoFuncionaria Is Nothing Then
					Throw New Exception("Não foi possivel obter o funcionário no arquivo CNAB240 Folha de Pagamento")
				End If
			End If
			Dim Detalhe As String
			Detalhe = PagamentoBO.CdBanco
			Detalhe = Detalhe & "0001"
			Detalhe = Detalhe & 3.ToString
			Detalhe = Detalhe & QtSequencialDoRegistroNoLote.ToString.PadLeft(5, "0").Substring(0, 5)
			Detalhe = Detalhe & "B"
			Detalhe = Detalhe & New String(" ").PadLeft(3, CChar(" "))
			' The payee type follows the same 11-digit rule as the headers, here applied to the
			' employee's document, which is then padded and cut to 14.
			Detalhe = Detalhe & If(ValidarCampo.RetirarMarcadores(PessoaBONaoFuncionaria.CdCgcCpf).Length = 11, "1", "2")
			Detalhe = Detalhe & ValidarCampo.RetirarMarcadores(PessoaBONaoFuncionaria.CdCgcCpf).PadLeft(14, "0").Substring(0, 14)
			If Not PessoaBONaoFuncionaria.NmLogradouro = Nothing Then
				' Accents are removed before padding here, and the result is then cut to 30.
				Detalhe = Detalhe & BriviLio.Valor.Comum.Texto.RemoveAcentos(PessoaBONaoFuncionaria.NmLogradouro).PadRight(30, CChar(" ")).Substring(0, 30)
			Else
				Throw New Exception("O logradouro do funcionário de código : " & RegistroLoteArquivoCNAB240BO.CdPessoa.ToString & " está em branco")
			End If
			Detalhe = Detalhe & PessoaBONaoFuncionaria.NoImovel.ToString.PadLeft(5, CChar("0"))
			If Not PessoaBONaoFuncionaria.DsComplemento = Nothing Then
				Detalhe = Detalhe & BriviLio.Valor.Comum.Texto.RemoveAcentos(PessoaBONaoFuncionaria.DsComplemento).PadRight(15, CChar(" ")).Substring(0, 15)
			Else
				Detalhe = Detalhe & New String(" ").PadRight(15, CChar(" "))
			End If
			If Not PessoaBONaoFuncionaria.NmBairro = Nothing Then
				' The district is required, padded to 15 and cut to 15. The city follows with the
				' same handling at 20.
				Detalhe = Detalhe & BriviLio.Valor.Comum.Texto.RemoveAcentos(PessoaBONaoFuncionaria.NmBairro.PadRight(15, CChar(" "))).Substring(0, 15)
			Else
				Throw New Exception("O bairro do funcionário de código : " & RegistroLoteArquivoCNAB240BO.CdPessoa.ToString & " está em branco")
			End If
			If Not PessoaBONaoFuncionaria.NmCidade = Nothing Then
				Detalhe = Detalhe & BriviLio.Valor.Comum.Texto.RemoveAcentos(PessoaBONaoFuncionaria.NmCidade.PadRight(20, CChar(" "))).Substring(0, 20)
			Else
				Throw New Exception("A cidade do funcionário de código : " & RegistroLoteArquivoCNAB240BO.CdPessoa.ToString & " está em branco")
			End If
			If Not PessoaBONaoFuncionaria.CdEp = Nothing Then
				' The same five-digit cut and "000" suffix are used as in the lot header.
				Detalhe = Detalhe & ValidarCampo.RetirarMarcadores(PessoaBONaoFuncionaria.CdEp).PadLeft(5, "0").Substring(0, 5)
			Else
				Throw New Exception("O CEP do funcionário de código : " & RegistroLoteArquivoCNAB240BO.CdPessoa.ToString & " está em branco")
			End If
			Detalhe = Detalhe & "000"
			If Not PessoaBONaoFuncionaria.DsSiglaUF = Nothing Then
				' PadRight puts the space after a one-letter value, the opposite of the lot
				' header.
				Detalhe = Detalhe & PessoaBONaoFuncionaria.DsSiglaUF.PadRight(2, CChar(" "))
			Else
				Throw New Exception("A UF do funcionário de código : " & RegistroLoteArquivoCNAB240BO.CdPessoa.ToString & " está em branco")
			End If
			' The date comes from PagamentoBO, whereas segment A takes it from the lot record.
			Detalhe = Detalhe & ValidarCampo.RetirarMarcadores(Format(PagamentoBO.DtPagamento, "dd/MM/yyyy"))
			' The amount is rounded, made positive and converted to text. Both "." and "," are
			' then removed, so 1234.56 becomes "123456" and then "000000000123456". A value whose
			' text shows one decimal, such as 1234.5, loses a digit of scale, giving "12345".
			Detalhe = Detalhe & (Replace(Replace(Math.Abs(Math.Round(PagamentoBO.VlPagamento, 2)), ".", ""), ",", "")).ToString.PadLeft(15, "0").Substring(0, 15)
			' Four zero fields of 15 characters each, 60 in all.
			Detalhe = Detalhe & "000000000000000"
			Detalhe = Detalhe & "000000000000000"
			Detalhe = Detalhe & "000000000000000"
			Detalhe = Detalhe & "000000000000000"
			' The payable number is zero-padded to 15 and not cut, followed by "0", "000000" and
			' eight blanks.
			Detalhe = Detalhe & PagamentoBO.NoContasAPagar.ToString.PadLeft(15, CChar("0"))
			Detalhe = Detalhe & 0.ToString
			Detalhe = Detalhe & "000000"
			Detalhe = Detalhe & New String(" ").PadRight(8, CChar(" "))
			Return Detalhe

		Catch ex As Exception
			Throw New Exception("Erro ao gerar HEADER DO LOTE do arquivo de remessa.", ex)
		End Try
	End Function

	''' <summary>
	''' The widths are 3+4+1+9+6+18+18+6+165+10, which total 240. The record count and the total
	''' come from the caller.
	''' </summary>
	Private Function GerarTrailerDeLoteCNAB240(ByVal PagamentoBO As PagamentoBO, ByVal RegistroLoteArquivoCNAB240BO As RegistroLoteArquivoCNAB240BO, ByVal QtDeRegistroDoLote As Integer, ByVal VlTotalRegistros As Decimal) As String
		Try
			Dim detalhe As String
			detalhe = PagamentoBO.CdBanco
			' The file code is zero-padded to 4, as in the lot header, but here it is read from
			' the lot record.
			detalhe = detalhe & RegistroLoteArquivoCNAB240BO.CdArquivoCNAB240.ToString.PadLeft(4, "0")
			detalhe = detalhe & 5.ToString
			' New String("") is empty, so PadLeft(9) yields nine spaces.
			detalhe = detalhe & New String("").PadLeft(9, CChar(" "))
			' An Integer's text has no separators, so the Replace calls leave it unchanged. 12
			' becomes "000012". A count above six digits would widen the line.
			detalhe = detalhe & (Replace(Replace(QtDeRegistroDoLote, ".", ""), ",", "")).ToString.PadLeft(6, "0")
			' The total is handled like the segment B amount: 1234.56 becomes "123456", which is
			' zero-padded to 18 and cut to 18.
			detalhe = detalhe & (Replace(Replace(Math.Abs(Math.Round(VlTotalRegistros, 2)), ".", ""), ",", "")).ToString.PadLeft(18, "0").Substring(0, 18)
			' Eighteen zeros and then six zeros come before the 175 trailing blanks.
			detalhe = detalhe & New String("").PadLeft(18, CChar("0"))
			detalhe = detalhe & New String("").PadLeft(6, CChar("0"))
			detalhe = detalhe & New String(" ").PadLeft(165, CChar(" "))
			detalhe = detalhe & New String(" ").PadLeft(10, CChar(" "))
			Return detalhe

		Catch ex As Exception
			Throw New Exception("Erro ao gerar HEADER DO LOTE do arquivo de remessa.", ex)
		End Try
	End Function

	''' <summary>
	''' The widths are 3+4+1+9+6+6+6+205, which total 240. The file count is written before the lot
	''' count, the reverse of the parameter order.
	''' </summary>
	Private Function GerarTrailerDoArquivoCNAB240(ByVal PagamentoBO As PagamentoBO, ByVal RegistroLoteArquivoCNAB240BO As RegistroLoteArquivoCNAB240BO, ByVal QtDeRegistroDoLote As Integer, ByVal QtDeRegistroDoArquivo As Integer) As String
		Try
			Dim detalhe As String
			detalhe = PagamentoBO.CdBanco
			detalhe = detalhe & "9999"
			detalhe = detalhe & 9.ToString
			detalhe = detalhe & New String(" ").PadLeft(9, CChar(" "))
			' The six-digit literal is written as it stands; PadLeft has no effect because it is
			' already six characters.
			detalhe = detalhe & "000001".ToString.PadLeft(6, "0")
			' Both counts are zero-padded to 6 and not cut.
			detalhe = detalhe & (Replace(Replace(QtDeRegistroDoArquivo, ".", ""), ",", "")).ToString.PadLeft(6, "0")
			detalhe = detalhe & (Replace(Replace(QtDeRegistroDoLote, ".", ""), ",", "")).ToString.PadLeft(6, "0")
			detalhe = detalhe & New String(" ").PadLeft(205, CChar(" "))
			Return detalhe

		Catch ex As Exception
			Throw New Exception("Erro ao gerar HEADER DO LOTE do arquivo de remessa.", ex)
		End Try
	End Function

	''' <summary>
	''' Lists expense payments through a dedicated DAL query taking the user, payment and expense
	''' codes. The cash and bank entry numbers it fills are the ones AlterarPagamentoDeDespesa and
	''' ExcluirPagamentoDeDespesa use to find the linked records.
	''' </summary>
	Public Function ConsultarPagamentoDeDespesa(ByVal CdPessoaUsuaria As Integer, ByVal CdPagamento As Integer, ByVal NoDespesa As Integer) As List(Of PagamentoBO)
		Dim _Dao As IPagamentoDAL
		_Dao = FabricaDeDados.FabricarPagamentoDAL
		Dim dr As Common.DbDataReader = Nothing
		Dim lstPagamentoBO As List(Of PagamentoBO) = New List(Of PagamentoBO)

		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If
			dr = _Dao._consultarPagamentoDeDespesa(BDados, CdPessoaUsuaria, CdPagamento, NoDespesa)

			Do While dr.Read
				Dim PagamentoBO As New PagamentoBO(BDados)

				With PagamentoBO
					If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
						.CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria")
					Else
						.CdPessoaUsuaria = Nothing
					End If
					If dr.Item("Cd_Pagamento") IsNot DBNull.Value Then
						.CdPagamento = dr.Item("Cd_Pagamento")
					Else
						.CdPagamento = Nothing
					End If
					If dr.Item("No_PagamentoPor") IsNot DBNull.Value Then
						.NoPagamentoPor = dr.Item("No_PagamentoPor")
					Else
						.NoPagamentoPor = Nothing
					End If
					If dr.Item("Vl_Principal") IsNot DBNull.Value Then
						.VlPrincipal = dr.Item("Vl_Principal")
					Else
						.VlPrincipal = Nothing
					End If
					If dr.Item("Vl_Pagamento") IsNot DBNull.Value Then
						.VlPagamento = dr.Item("Vl_Pagamento")
					Else
						.VlPagamento = Nothing
					End If
					' The query's Dt_Lancamento column fills DtPagamento; no Dt_Pagamento column
					' is read here.
					If dr.Item("Dt_Lancamento") IsNot DBNull.Value Then
						.DtPagamento = dr.Item("Dt_Lancamento")
					Else
						.DtPagamento = Nothing
					End If
					If dr.Item("No_LancamentoCaixaGeral") IsNot DBNull.Value Then
						.NoLancamentoCaixaGeral = dr.Item("No_LancamentoCaixaGeral")
					Else
						.NoLancamentoCaixaGeral = Nothing
					End If
					If dr.Item("No_LanCcBancaria") IsNot DBNull.Value Then
						.NoLanCcBancaria = dr.Item("No_LanCcBancaria")
					Else
						.NoLanCcBancaria = Nothing
					End If
					If dr.Item("Cd_TipoLanCCBancaria") IsNot DBNull.Value Then
						.CdTipoLanCCBancaria = dr.Item("Cd_TipoLanCCBancaria")
					Else
						.CdTipoLanCCBancaria = Nothing
					End If
					' Id_Lancamento and Ds_Historico fall back to String.Empty, while the numeric
					' and flag columns fall back to Nothing.
					If dr.Item("Id_Lancamento") IsNot DBNull.Value Then
						.IdLancamento = dr.Item("Id_Lancamento")
					Else
						.IdLancamento = String.Empty
					End If
					If dr.Item("Ds_Historico") IsNot DBNull.Value Then
						.DsHistorico = dr.Item("Ds_Historico")
					Else
						.DsHistorico = String.Empty
					End If
					If dr.Item("Ic_Conciliado") IsNot DBNull.Value Then
						.IcConciliado = dr.Item("Ic_Conciliado")
					Else
						.IcConciliado = Nothing
					End If
					If dr.Item("Cd_Banco") IsNot DBNull.Value Then
						.CdBanco = dr.Item("Cd_Banco")
					Else
						.CdBanco = Nothing
					End If
					If dr.Item("Cd_Agencia") IsNot DBNull.Value Then
						.CdAgencia = dr.Item("Cd_Agencia")
					Else
						.CdAgencia = Nothing
					End If
					If dr.Item("Cd_Conta") IsNot DBNull.Value Then
						.CdConta = dr.Item("Cd_Conta")
					Else
						.CdConta = Nothing
					End If
				End With
				lstPagamentoBO.Add(PagamentoBO)
			Loop

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
			If Not dr Is Nothing Then dr.Close()
		End Try
		Return lstPagamentoBO
	End Function

	''' <summary>
	''' Inserts a payment, its link to the expense, and either a bank entry or a cash entry with its
	''' link, all in one new transaction. It returns True only when every insert succeeded and the
	''' scope completed.
	''' </summary>
	Public Function IncluirPagamentoDeDespesa(ByVal PagamentoBO As PagamentoBO, ByVal DespesaBO As DespesaBO) As Boolean
		Try
			' The scope is created before the connection is opened, so the open happens inside the
			' new transaction.
			Using txEscopo As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				' These checks throw ErroGenericoException rather than a validation error. The
				' outer generic Catch therefore rethrows them, and the uncompleted scope commits
				' nothing.
				If PagamentoBO Is Nothing Then
					Throw New ErroGenericoException("Não informado pagamento")
				End If

				If DespesaBO Is Nothing Then
					Throw New ErroGenericoException("Não informado Despesa")
				End If
				Dim CdPagamento_ As Integer
				Try
					With PagamentoBO
						' The payment is inserted first because its returned code links every
						' later record. A code of 0 returns False and leaves the scope
						' uncommitted.
						CdPagamento_ = ._incluir()
						If CdPagamento_ = 0 Then
							Return False
						End If
					End With
				Catch exEval As ErroValidacaoException
					Return False
				Catch ex As Exception
					Throw New ErroGenericoException("Erro ao incluir o pagamento ")
				End Try
				Dim PagamentoDeDespesaBO As PagamentoDeDespesaBO
				Try
					PagamentoDeDespesaBO = New PagamentoDeDespesaBO(BDados)
					With PagamentoDeDespesaBO
						' The link's user code is taken from Contexto, not from PagamentoBO.
						.CdPessoaUsuaria = Contexto.CdPessoaUsuaria
						.CdPagamento = CdPagamento_
						.NoDespesa = DespesaBO.NoDespesa
						._incluir()
					End With
				Catch exEval As ErroValidacaoException
					Return False
				Catch ex As Exception
					Throw New ErroGenericoException("Erro ao incluir Pagamento De Despesa ")
				End Try
				Dim NoLanCcBancaria As Integer
				' A bank code above 0 takes the bank-account path; 0 or less takes the cash-book
				' path. A payment with CdBanco 0 therefore produces a LanCaixaGeralBO and a
				' PagamentoPorCaixaBO.
				If PagamentoBO.CdBanco > 0 Then

					Try
						With New LanCcBancariaBO(BDados)
							.CdAgencia = PagamentoBO.CdAgencia
							.CdBanco = PagamentoBO.CdBanco
							.CdConta = PagamentoBO.CdConta
							.CdPessoaUsuaria = PagamentoBO.CdPessoaUsuaria
							.CdTipoLanCCBancaria = PagamentoBO.CdTipoLanCCBancaria
							.DsHistorico = PagamentoBO.DsHistorico
							.DtLanPrevisto = PagamentoBO.DtPagamento
							.IcConciliado = False
							.IcLancamentoFeitoPeloSistema = False
							' The entry number is set to 0 before _incluir, and the number
							' _incluir returns is stored in the link that follows.
							.NoLanCcBancaria = 0
							.VlLancamento = PagamentoBO.VlPagamento
							NoLanCcBancaria = ._incluir()
						End With
					Catch exEval As ErroValidacaoException
						Return False
					Catch ex As Exception
						Throw New ErroGenericoException("Erro ao incluir o Lancamento Bancario")
					End Try
					Try
						With New PagamentoPorLanCcBancariaBO(BDados)
							.CdPagamento = CdPagamento_
							.CdPessoaUsuaria = PagamentoBO.CdPessoaUsuaria
							.NoLanCcBancaria = NoLanCcBancaria
							._incluir()
						End With
					Catch exEval As ErroValidacaoException
						Return False
					Catch ex As Exception
						Throw New ErroGenericoException("Erro ao incluir o pagamento por Lancamento Bancario")
					End Try
				Else

					Dim NoLancamentoCaixaGeral As Integer
					Try
						With New LanCaixaGeralBO(BDados)
							' The cash path takes the user code from Contexto, whereas the bank
							' path takes it from PagamentoBO.
							.CdPessoaUsuaria = Contexto.CdPessoaUsuaria
							.NoLancamentoCaixaGeral = 0
							.DtLancamento = PagamentoBO.DtPagamento
							.DsHistorico = PagamentoBO.DsHistorico
							.IcConciliado = False
							' The entry is created with a zero balance and marked as not
							' reconciled and not system-made. A returned number of 0 aborts with
							' False.
							.VlSaldo = 0.0
							.VlLancamento = PagamentoBO.VlPagamento
							.IcLancamentoFeitoPeloSistema = False
							NoLancamentoCaixaGeral = ._incluir()
							If NoLancamentoCaixaGeral = 0 Then
								Return False
							End If
						End With
					Catch exEval As ErroValidacaoException
						Return False
					Catch ex As Exception
						Throw New ErroGenericoException("Erro ao incluir o Lancamento Caixa Geral ")
					End Try
					Try
						With New PagamentoPorCaixaBO(BDados)
							.CdPagamento = CdPagamento_
							.CdPessoaUsuaria = Contexto.CdPessoaUsuaria
							.DtLancamento = PagamentoBO.DtPagamento
							.NoLancamentoCaixaGeral = NoLancamentoCaixaGeral
							._incluir()
						End With
					Catch exEval As ErroValidacaoException
						Return False
					Catch ex As Exception
						Throw New ErroGenericoException("Erro ao incluir o Pagamento Caixa ")
					End Try

				End If
				' Reached only after both inserts of the chosen path; returning False earlier
				' disposes the scope without committing.
				txEscopo.Complete()
			End Using
		Catch exEval As ErroValidacaoException
			' A validation error that escapes the inner handlers also yields False rather than an
			' exception.
			Return False
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
		Return True
	End Function

	''' <summary>
	''' Updates an expense payment and the cash or bank entry linked to it. The edit is refused with
	''' a message box and False when a linked entry is already reconciled.
	''' </summary>
	Public Function AlterarPagamentoDeDespesa(ByVal PagamentoEdicaoBO As PagamentoBO) As Boolean
		Dim LanCaixaGeralBO As LanCaixaGeralBO = Nothing
		Dim LanCcBancariaBO As LanCcBancariaBO = Nothing
		Try
			BDados.AbrirConexao()
			If PagamentoEdicaoBO Is Nothing Then
				Throw New ErroGenericoException("Não informado pagamento")
			End If
			Dim PagamentoPorCaixaBO As PagamentoPorCaixaBO
			Dim PagamentoPorLanCcBancariaBO As PagamentoPorLanCcBancariaBO
			' Each lookup goes through a fresh BP instance from the factory functions, so it runs
			' on that instance's own connection. The cash-link lookup passes Nothing and 0 for its
			' last two arguments.
			PagamentoPorCaixaBO = _PagamentoPorCaixaBP.Obter(PagamentoEdicaoBO.CdPagamento, PagamentoEdicaoBO.CdPessoaUsuaria, Nothing, 0)
			PagamentoPorLanCcBancariaBO = _PagamentoPorLanCcBancariaBP.Obter(PagamentoEdicaoBO.CdPagamento, PagamentoEdicaoBO.CdPessoaUsuaria, PagamentoEdicaoBO.NoLanCcBancaria)
			' The cash entry is fetched only when a link exists and carries a positive entry
			' number.
			If Not PagamentoPorCaixaBO Is Nothing AndAlso PagamentoPorCaixaBO.NoLancamentoCaixaGeral > 0 Then
				LanCaixaGeralBO = _LanCaixaGeralBP.Obter(Contexto.CdPessoaUsuaria, PagamentoPorCaixaBO.NoLancamentoCaixaGeral)
			End If
			' A reconciled cash entry blocks the whole edit. A modal message box is shown and
			' False is returned before anything is written.
			If Not LanCaixaGeralBO Is Nothing AndAlso LanCaixaGeralBO.IcConciliado Then
				MsgBox("Alteração do pagamento não permitida." & vbCrLf &
					   "O lançamento foi conciliado no caixa geral.", MsgBoxStyle.Critical, "Não atualizado")
				Return False
			End If
			If Not PagamentoPorLanCcBancariaBO Is Nothing AndAlso PagamentoPorLanCcBancariaBO.NoLanCcBancaria > 0 Then
				LanCcBancariaBO = _LanCcBancariaBP.Obter(PagamentoPorLanCcBancariaBO.CdPessoaUsuaria, PagamentoPorLanCcBancariaBO.NoLanCcBancaria)
			End If
			' The same block applies to a reconciled bank entry, and the message names its
			' account.
			If Not LanCcBancariaBO Is Nothing AndAlso LanCcBancariaBO.IcConciliado Then
				MsgBox("Alteração do pagamento não permitida." & vbCrLf &
					   "O lançamento foi conciliado na conta bancária " & LanCcBancariaBO.CdConta, MsgBoxStyle.Critical, "Não atualizado")
				Return False
			End If
			' Closed so that the reopen inside the new scope takes place under its transaction.
			BDados.FecharConexao()
			Using txEscopo As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				' The old cash link is deleted before the payment changes and recreated after the
				' entry update with the edited date, because the link row stores DtLancamento.
				If Not PagamentoPorCaixaBO Is Nothing Then
					Try
						PagamentoPorCaixaBO._excluir()
					Catch exEval As ErroValidacaoException
						Return False
					Catch ex As Exception
						Throw ex
					End Try

				End If
				Try
					' Validation errors yield False with nothing committed. Other errors are
					' replaced by an ErroGenericoException carrying only this message.
					PagamentoEdicaoBO._alterar()
				Catch exEval As ErroValidacaoException
					Return False
				Catch ex As Exception
					Throw New ErroGenericoException("Erro ao alterar o Pagamento ")
				End Try

				If Not LanCaixaGeralBO Is Nothing Then
					Try
						With LanCaixaGeralBO
							' The entry is reloaded inside the transaction before being
							' overwritten, so fields not set here keep their stored values. The
							' reconciled flag is forced to False.
							._consultar()
							.DtLancamento = PagamentoEdicaoBO.DtPagamento
							.DsHistorico = PagamentoEdicaoBO.DsHistorico
							.IcConciliado = False
							.VlLancamento = PagamentoEdicaoBO.VlPagamento
							.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar
							._alterar()
						End With
					Catch exEval As ErroValidacaoException
						Return False
					Catch ex As Exception
						Throw ex
					End Try
					' The connection is reopened only if a preceding BO call left it closed.
					If BDados.Conexao.State = ConnectionState.Closed Then BDados.AbrirConexao()
					Try
						' The new link uses the entry number just updated and the user from
						' Contexto, and it is marked as not synchronized.
						With New PagamentoPorCaixaBO(BDados)
							.CdPagamento = PagamentoEdicaoBO.CdPagamento
							.CdPessoaUsuaria = Contexto.CdPessoaUsuaria
							.DtLancamento = PagamentoEdicaoBO.DtPagamento
							.NoLancamentoCaixaGeral = LanCaixaGeralBO.NoLancamentoCaixaGeral
							.IcSincronizado = False
							.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir
							._incluir()
						End With
					Catch exEval As ErroValidacaoException
						Return False
					Catch ex As Exception
						Throw New ErroGenericoException("Erro ao incluir o Pagamento Caixa ")
					End Try
				End If
				' The bank entry is updated in place from the edited payment. Its link row is
				' neither deleted nor recreated.
				If Not LanCcBancariaBO Is Nothing Then
					Try
						With LanCcBancariaBO
							.CdAgencia = PagamentoEdicaoBO.CdAgencia
							.CdBanco = PagamentoEdicaoBO.CdBanco
							.CdConta = PagamentoEdicaoBO.CdConta
							.CdTipoLanCCBancaria = PagamentoEdicaoBO.CdTipoLanCCBancaria
							.DsHistorico = PagamentoEdicaoBO.DsHistorico
							.DtLanPrevisto = PagamentoEdicaoBO.DtPagamento
							.IdLancamento = PagamentoEdicaoBO.IdLancamento
							.VlLancamento = PagamentoEdicaoBO.VlPagamento
							.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar
							._alterar()
						End With
					Catch exEval As ErroValidacaoException
						Return False
					Catch ex As Exception
						Throw ex
					End Try

				End If
				' Only after the link, payment and entry updates have all succeeded is the
				' transaction marked to commit.
				txEscopo.Complete()
			End Using
		Catch exEval As ErroValidacaoException
			Return False
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
		Return True
	End Function

	''' <summary>
	''' Deletes an expense payment together with its cash and bank entries and their links. The
	''' entries and links go first, in one scope; the expense link and the payment follow
	''' afterwards.
	''' </summary>
	Public Function ExcluirPagamentoDeDespesa(ByVal PagamentoBO As PagamentoBO, ByVal DespesaBO As DespesaBO) As Boolean
		Dim LanCaixaGeralBO As LanCaixaGeralBO = Nothing
		Dim LanCcBancariaBO As LanCcBancariaBO = Nothing
		Try
			BDados.AbrirConexao()
			If PagamentoBO Is Nothing Then
				Throw New ErroGenericoException("Não informado pagamento")
			End If
			If DespesaBO Is Nothing Then
				Throw New ErroGenericoException("Não informado Despesa")
			End If
			Dim PagamentoPorCaixaBO As PagamentoPorCaixaBO
			Dim PagamentoPorLanCcBancariaBO As PagamentoPorLanCcBancariaBO
			' The cash link is found with the payment's date and cash-entry number. Its entry is
			' fetched only when the link exists.
			PagamentoPorCaixaBO = _PagamentoPorCaixaBP.Obter(PagamentoBO.CdPagamento, PagamentoBO.CdPessoaUsuaria, PagamentoBO.DtPagamento, PagamentoBO.NoLancamentoCaixaGeral)
			If Not PagamentoPorCaixaBO Is Nothing Then
				LanCaixaGeralBO = _LanCaixaGeralBP.Obter(Contexto.CdPessoaUsuaria, PagamentoPorCaixaBO.NoLancamentoCaixaGeral)
			End If
			PagamentoPorLanCcBancariaBO = _PagamentoPorLanCcBancariaBP.Obter(PagamentoBO.CdPagamento, PagamentoBO.CdPessoaUsuaria, PagamentoBO.NoLanCcBancaria)
			If Not PagamentoPorLanCcBancariaBO Is Nothing Then
				LanCcBancariaBO = _LanCcBancariaBP.Obter(PagamentoPorLanCcBancariaBO.CdPessoaUsuaria, PagamentoPorLanCcBancariaBO.NoLanCcBancaria)
			End If
			' Closed so that the reopen inside the scope takes place under the new transaction.
			BDados.FecharConexao()
			Using txEscopo As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				' Link rows are removed before the entries they point to: the bank link, then the
				' bank entry, then the cash link, then the cash entry.
				Try
					If Not PagamentoPorLanCcBancariaBO Is Nothing Then _PagamentoPorLanCcBancariaBP.Excluir(PagamentoPorLanCcBancariaBO, False)
				Catch exEval As ErroValidacaoException
					Return False
				Catch ex As Exception
					Throw New ErroGenericoException("Erro ao incluir o Pagamento por lançamento bancário")
				End Try
				Try
					If Not LanCcBancariaBO Is Nothing Then _LanCcBancariaBP.Excluir(LanCcBancariaBO, False)
				Catch exEval As ErroValidacaoException
					Return False
				Catch ex As Exception
					Throw New ErroGenericoException("Erro ao incluir o lançamento bancário")
				End Try
				Try
					If Not PagamentoPorCaixaBO Is Nothing Then _PagamentoPorCaixaBP.Excluir(PagamentoPorCaixaBO, False)
				Catch exEval As ErroValidacaoException
					Return False
				Catch ex As Exception
					Throw New ErroGenericoException("Erro ao incluir o Pagamento por Caixa ")
				End Try

				Try
					If Not LanCaixaGeralBO Is Nothing Then _LanCaixaGeralBP.Excluir(LanCaixaGeralBO, False)
				Catch exEval As ErroValidacaoException
					Return False
				Catch ex As Exception
					Throw New ErroGenericoException("Erro ao incluir o lançamento do caixa geral ")
				End Try
				' Completes the scope after the four entry and link deletions. The expense link
				' and the payment are deleted afterwards, outside it.
				txEscopo.Complete()
			End Using
			' The scope's Using has ended, so the connection may have been left closed and is
			' reopened only when needed.
			If BDados.Conexao.State = ConnectionState.Closed Then BDados.AbrirConexao()
			Try
				Dim PagamentoDeDespesaBO As PagamentoDeDespesaBO
				' The expense link is looked up with the expense number and removed before the
				' payment row itself.
				PagamentoDeDespesaBO = _PagamentoDeDespesaBP.Obter(PagamentoBO.CdPagamento, PagamentoBO.CdPessoaUsuaria, DespesaBO.NoDespesa)
				If Not PagamentoDeDespesaBO Is Nothing Then _PagamentoDeDespesaBP.Excluir(PagamentoDeDespesaBO, False)
			Catch exEval As ErroValidacaoException
				Return False
			Catch ex As Exception
				Throw New ErroGenericoException("Erro ao incluir o PagamentoDeDespesa")
			End Try
			Try
				' Runs on a fresh PagamentoBP with its own connection. Its Excluir opens its own
				' RequiresNew scope, so this deletion commits independently of the earlier one.
				_PagamentoBP.Excluir(PagamentoBO, False)
			Catch exEval As ErroValidacaoException
				Return False
			Catch ex As Exception
				Throw New ErroGenericoException("Erro ao incluir o Pagamento")
			End Try
		Catch exEval As ErroValidacaoException
			Return False
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
		Return True
	End Function

	''' <summary>
	''' Lists payments of payable accounts through a dedicated DAL query. It uses the same column
	''' rules as ConsultarPagamentoDeDespesa and adds Nm_Pessoa.
	''' </summary>
	Public Function ConsultarPagamentoDeContasAPagar(ByVal CdPessoaUsuaria As Integer, ByVal CdPagamento As Integer, ByVal NoContaAPagar As Integer) As List(Of PagamentoBO)
		Dim _Dao As IPagamentoDAL
		_Dao = FabricaDeDados.FabricarPagamentoDAL
		Dim dr As Common.DbDataReader = Nothing
		Dim lstPagamentoBO As List(Of PagamentoBO) = New List(Of PagamentoBO)

		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If
			' The user, payment and payable codes pass straight to the DAL, which decides how each
			' one filters.
			dr = _Dao._consultarPagamentoDeContasAPagar(BDados, CdPessoaUsuaria, CdPagamento, NoContaAPagar)

			Do While dr.Read
				Dim PagamentoBO As New PagamentoBO(BDados)

				With PagamentoBO
					If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
						.CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria")
					Else
						.CdPessoaUsuaria = Nothing
					End If
					If dr.Item("Cd_Pagamento") IsNot DBNull.Value Then
						.CdPagamento = dr.Item("Cd_Pagamento")
					Else
						.CdPagamento = Nothing
					End If
					If dr.Item("No_PagamentoPor") IsNot DBNull.Value Then
						.NoPagamentoPor = dr.Item("No_PagamentoPor")
					Else
						.NoPagamentoPor = Nothing
					End If
					If dr.Item("Vl_Principal") IsNot DBNull.Value Then
						.VlPrincipal = dr.Item("Vl_Principal")
					Else
						.VlPrincipal = Nothing
					End If
					If dr.Item("Vl_Pagamento") IsNot DBNull.Value Then
						.VlPagamento = dr.Item("Vl_Pagamento")
					Else
						.VlPagamento = Nothing
					End If
					' As in the expense query, Dt_Lancamento fills DtPagamento.
					If dr.Item("Dt_Lancamento") IsNot DBNull.Value Then
						.DtPagamento = dr.Item("Dt_Lancamento")
					Else
						.DtPagamento = Nothing
					End If
					If dr.Item("No_LancamentoCaixaGeral") IsNot DBNull.Value Then
						.NoLancamentoCaixaGeral = dr.Item("No_LancamentoCaixaGeral")
					Else
						.NoLancamentoCaixaGeral = Nothing
					End If
					If dr.Item("No_LanCcBancaria") IsNot DBNull.Value Then
						.NoLanCcBancaria = dr.Item("No_LanCcBancaria")
					Else
						.NoLanCcBancaria = Nothing
					End If
					If dr.Item("Cd_TipoLanCCBancaria") IsNot DBNull.Value Then
						.CdTipoLanCCBancaria = dr.Item("Cd_TipoLanCCBancaria")
					Else
						.CdTipoLanCCBancaria = Nothing
					End If
					If dr.Item("Id_Lancamento") IsNot DBNull.Value Then
						.IdLancamento = dr.Item("Id_Lancamento")
					Else
						.IdLancamento = String.Empty
					End If
					If dr.Item("Ds_Historico") IsNot DBNull.Value Then
						.DsHistorico = dr.Item("Ds_Historico")
					Else
						.DsHistorico = String.Empty
					End If
					If dr.Item("Ic_Conciliado") IsNot DBNull.Value Then
						.IcConciliado = dr.Item("Ic_Conciliado")
					Else
						.IcConciliado = Nothing
					End If
					If dr.Item("Cd_Banco") IsNot DBNull.Value Then
						.CdBanco = dr.Item("Cd_Banco")
					Else
						.CdBanco = Nothing
					End If
					If dr.Item("Cd_Agencia") IsNot DBNull.Value Then
						.CdAgencia = dr.Item("Cd_Agencia")
					Else
						.CdAgencia = Nothing
					End If
					If dr.Item("Cd_Conta") IsNot DBNull.Value Then
						.CdConta = dr.Item("Cd_Conta")
					Else
						.CdConta = Nothing
					End If
					' The person's name falls back to String.Empty when the column is DBNull.
					If dr.Item("Nm_Pessoa") IsNot DBNull.Value Then
						.NmPessoa = dr.Item("Nm_Pessoa")
					Else
						.NmPessoa = String.Empty
					End If
				End With
				lstPagamentoBO.Add(PagamentoBO)
			Loop

		Catch ex As Exception
			Throw ex
		Finally
			' As in the other queries, the connection is closed before the reader, on both success
			' and failure.
			BDados.FecharConexao()
			If Not dr Is Nothing Then dr.Close()
		End Try
		Return lstPagamentoBO
	End Function

End Class
