''' <summary>
''' Business layer for card-receivable write-offs: it checks permission, then either reads rows
''' through a DAL from FabricaDeDados into BaixaRecebivelCartaoBO objects, or hands BOs to their own
''' _salvar, _incluir, _alterar and _excluir methods. One BancoDeDados instance is shared by this
''' object and every BO it creates or passes to DefinirBDados; it is built per system module or
''' handed in. Public methods open the connection themselves and close it in Finally, while the
''' Friend _consultar and _obter leave the connection as the caller set it. Saves and deletes check
''' permission on a short-lived connection, then reopen it inside a RequiresNew TransactionScope, so
''' a batch commits together or not at all.
''' </summary>
Public Class BaixaRecebivelCartaoBP
	''' <summary>
	''' Database access shared with every BO this class builds; only the constructors assign it.
	''' </summary>
	Private _BDados As BancoDeDados
	''' <summary>
	''' Identity passed to Contexto._obterUsuario on each permission check.
	''' </summary>
	Private _usuarioVO As Comum.UsuarioVO

	''' <summary>
	''' Always throws, so callers must use an overload that supplies the module and the user.
	''' </summary>
	Public Sub New()
		Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe BaixaRecebivelCartaoBP sem informar o módulo do Sistema")
	End Sub

	''' <summary>
	''' Builds a fresh BancoDeDados for the given module with an empty second argument. Each listed
	''' module maps to itself, and a value not listed in the Select leaves _BDados as Nothing.
	''' </summary>
	Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
		Select Case NoModuloSistema
			Case Comum.Enumerador.ModuloSistema.Controlador
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Controlador, "")
			Case Comum.Enumerador.ModuloSistema.TabelaAuxiliar
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.TabelaAuxiliar, "")
			Case Comum.Enumerador.ModuloSistema.Arquivo
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Arquivo, "")
			Case Comum.Enumerador.ModuloSistema.Rotina
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Rotina, "")
			Case Comum.Enumerador.ModuloSistema.Sincronizador
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Sincronizador, "")
			Case Comum.Enumerador.ModuloSistema.Relatorio
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Relatorio, "")
			Case Comum.Enumerador.ModuloSistema.ERPServico
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ERPServico, "")
			Case Comum.Enumerador.ModuloSistema.CP
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CP, "")
			Case Comum.Enumerador.ModuloSistema.CR
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CR, "")
			Case Comum.Enumerador.ModuloSistema.Fiscal
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Fiscal, "")
		End Select
		_usuarioVO = UsuarioVO
	End Sub

	''' <summary>
	''' Lets code in the same assembly reuse an existing BancoDeDados. The Friend _consultar and
	''' _obter depend on this, since they never open the connection themselves.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
		_BDados = BDados
		_usuarioVO = UsuarioVO
	End Sub

	Public ReadOnly Property BDados() As BancoDeDados
		Get
			Return _BDados
		End Get
	End Property

	Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
		Get
			Return _usuarioVO
		End Get
	End Property

	Public Event AndamentoBaixaRecebivelCartao(ByVal DsAndamento As String)

	''' <summary>
	''' Opens the connection, checks the Consultar key and reads every row the DAL returns into a
	''' new list. With no matching rows the result is an empty list, never Nothing. Both codes
	''' default to 0 and go unchanged to the DAL, which decides how they filter.
	''' </summary>
	Public Function Consultar(Optional ByVal CdBaixaRecebivelCartao As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of BaixaRecebivelCartaoBO)
		Dim BaixaRecebivelCartaoDAL As IBaixaRecebivelCartaoDAL = FabricaDeDados.FabricarBaixaRecebivelCartaoDAL()
		Dim LeitorDR As System.Data.Common.DbDataReader = Nothing
		Dim BaixaRecebivelCartaoBO As New List(Of BaixaRecebivelCartaoBO)
		Try
			BDados.AbrirConexao()
			' The check comes after opening because _acessoPermitido looks the user up through
			' BDados.
			If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			LeitorDR = BaixaRecebivelCartaoDAL._consultar(BDados, CdBaixaRecebivelCartao, CdPessoaUsuaria)
			While LeitorDR.Read()
				' Each BO receives the same BDados, so later operations on it use this class's
				' database.
				Dim BaixaRecebivelCartaoBOAux As New BaixaRecebivelCartaoBO(BDados)
				With BaixaRecebivelCartaoBOAux
					' Every column is null-checked: DBNull becomes 0 for codes and amounts, False
					' for flags and Nothing for the date. For example, a row with Vl_Desconto NULL
					' and Vl_Recebido 150.00 yields VlDesconto = 0 and VlRecebido = 150.00.
					If LeitorDR("Cd_BaixaRecebivelCartao") IsNot DBNull.Value Then
						.CdBaixaRecebivelCartao = CType(LeitorDR("Cd_BaixaRecebivelCartao"), Integer)
					Else
						.CdBaixaRecebivelCartao = 0
					End If
					If LeitorDR("Cd_PessoaUsuaria") IsNot DBNull.Value Then
						.CdPessoaUsuaria = CType(LeitorDR("Cd_PessoaUsuaria"), Integer)
					Else
						.CdPessoaUsuaria = 0
					End If
					If LeitorDR("Cd_RecebivelCartao") IsNot DBNull.Value Then
						.CdRecebivelCartao = CType(LeitorDR("Cd_RecebivelCartao"), Integer)
					Else
						.CdRecebivelCartao = 0
					End If
					If LeitorDR("Dt_Recebimento") IsNot DBNull.Value Then
						.DtRecebimento = CType(LeitorDR("Dt_Recebimento"), Date)
					Else
						' Nothing assigned to a Date gives Date.MinValue, so a NULL receipt date
						' cannot be told apart from a stored minimum date.
						.DtRecebimento = Nothing
					End If
					If LeitorDR("Ic_Atualizar") IsNot DBNull.Value Then
						.IcAtualizar = CType(LeitorDR("Ic_Atualizar"), Boolean)
					Else
						.IcAtualizar = False
					End If
					If LeitorDR("Ic_Sincronizado") IsNot DBNull.Value Then
						.IcSincronizado = CType(LeitorDR("Ic_Sincronizado"), Boolean)
					Else
						.IcSincronizado = False
					End If
					If LeitorDR("No_TipoBaixaRecebivelCartao") IsNot DBNull.Value Then
						.NoTipoBaixaRecebivelCartao = CType(LeitorDR("No_TipoBaixaRecebivelCartao"), Integer)
					Else
						.NoTipoBaixaRecebivelCartao = 0
					End If
					If LeitorDR("Vl_Ajuste") IsNot DBNull.Value Then
						.VlAjuste = CType(LeitorDR("Vl_Ajuste"), Decimal)
					Else
						.VlAjuste = 0
					End If
					If LeitorDR("Vl_Desconto") IsNot DBNull.Value Then
						.VlDesconto = CType(LeitorDR("Vl_Desconto"), Decimal)
					Else
						.VlDesconto = 0
					End If
					If LeitorDR("Vl_JurosAntecipacao") IsNot DBNull.Value Then
						.VlJurosAntecipacao = CType(LeitorDR("Vl_JurosAntecipacao"), Decimal)
					Else
						.VlJurosAntecipacao = 0
					End If
					If LeitorDR("Vl_Recebido") IsNot DBNull.Value Then
						.VlRecebido = CType(LeitorDR("Vl_Recebido"), Decimal)
					Else
						.VlRecebido = 0
					End If
					If LeitorDR("No_CheckSum") IsNot DBNull.Value Then
						.NoCheckSum = CType(LeitorDR("No_CheckSum"), Integer)
					Else
						.NoCheckSum = 0
					End If
				End With
				BaixaRecebivelCartaoBO.Add(BaixaRecebivelCartaoBOAux)
			End While
		Catch ex As Exception
			Throw ex
		Finally
			' Runs on success and on failure, so the connection is closed even when the permission
			' check or the mapping throws. The reader is closed afterwards when it was created.
			BDados.FecharConexao()
			If LeitorDR Is Nothing = False Then
				LeitorDR.Close()
			End If
		End Try
		Return BaixaRecebivelCartaoBO
	End Function

	''' <summary>
	''' Fetches at most one record. Only the first row read is mapped, and Nothing is returned when
	''' the DAL yields no row.
	''' </summary>
	Public Function Obter(ByRef CdBaixaRecebivelCartao As Integer, ByRef CdPessoaUsuaria As Integer) As BaixaRecebivelCartaoBO
		' Rejects the call only when both codes are 0. For example, (0, 5) or (12, 0) pass this
		' guard, while (0, 0) throws before any connection is opened.
		If CdBaixaRecebivelCartao = 0 And CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da BaixaRecebivelCartao, não foi informado o código para pesquisa")
		Dim BaixaRecebivelCartaoDAL As IBaixaRecebivelCartaoDAL = FabricaDeDados.FabricarBaixaRecebivelCartaoDAL()
		Dim LeitorDR As System.Data.Common.DbDataReader
		Dim BaixaRecebivelCartaoBO As BaixaRecebivelCartaoBO = Nothing
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			LeitorDR = BaixaRecebivelCartaoDAL._obter(BDados, CdBaixaRecebivelCartao, CdPessoaUsuaria)
			' If rather than While, so any rows after the first are ignored.
			If LeitorDR.Read() Then
				Dim BaixaRecebivelCartaoBOAux As New BaixaRecebivelCartaoBO(BDados)
				With BaixaRecebivelCartaoBOAux
					If LeitorDR("Cd_BaixaRecebivelCartao") IsNot DBNull.Value Then
						.CdBaixaRecebivelCartao = CType(LeitorDR("Cd_BaixaRecebivelCartao"), Integer)
					Else
						.CdBaixaRecebivelCartao = 0
					End If
					If LeitorDR("Cd_PessoaUsuaria") IsNot DBNull.Value Then
						.CdPessoaUsuaria = CType(LeitorDR("Cd_PessoaUsuaria"), Integer)
					Else
						.CdPessoaUsuaria = 0
					End If
					If LeitorDR("Cd_RecebivelCartao") IsNot DBNull.Value Then
						.CdRecebivelCartao = CType(LeitorDR("Cd_RecebivelCartao"), Integer)
					Else
						.CdRecebivelCartao = 0
					End If
					If LeitorDR("Dt_Recebimento") IsNot DBNull.Value Then
						.DtRecebimento = CType(LeitorDR("Dt_Recebimento"), Date)
					Else
						.DtRecebimento = Nothing
					End If
					If LeitorDR("Ic_Atualizar") IsNot DBNull.Value Then
						.IcAtualizar = CType(LeitorDR("Ic_Atualizar"), Boolean)
					Else
						.IcAtualizar = False
					End If
					If LeitorDR("Ic_Sincronizado") IsNot DBNull.Value Then
						.IcSincronizado = CType(LeitorDR("Ic_Sincronizado"), Boolean)
					Else
						.IcSincronizado = False
					End If
					If LeitorDR("No_TipoBaixaRecebivelCartao") IsNot DBNull.Value Then
						.NoTipoBaixaRecebivelCartao = CType(LeitorDR("No_TipoBaixaRecebivelCartao"), Integer)
					Else
						.NoTipoBaixaRecebivelCartao = 0
					End If
					If LeitorDR("Vl_Ajuste") IsNot DBNull.Value Then
						.VlAjuste = CType(LeitorDR("Vl_Ajuste"), Decimal)
					Else
						.VlAjuste = 0
					End If
					If LeitorDR("Vl_Desconto") IsNot DBNull.Value Then
						.VlDesconto = CType(LeitorDR("Vl_Desconto"), Decimal)
					Else
						.VlDesconto = 0
					End If
					If LeitorDR("Vl_JurosAntecipacao") IsNot DBNull.Value Then
						.VlJurosAntecipacao = CType(LeitorDR("Vl_JurosAntecipacao"), Decimal)
					Else
						.VlJurosAntecipacao = 0
					End If
					If LeitorDR("Vl_Recebido") IsNot DBNull.Value Then
						.VlRecebido = CType(LeitorDR("Vl_Recebido"), Decimal)
					Else
						.VlRecebido = 0
					End If
					If LeitorDR("No_CheckSum") IsNot DBNull.Value Then
						.NoCheckSum = CType(LeitorDR("No_CheckSum"), Integer)
					Else
						.NoCheckSum = 0
					End If
				End With
				BaixaRecebivelCartaoBO = BaixaRecebivelCartaoBOAux
			End If
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
			If LeitorDR Is Nothing = False Then
				LeitorDR.Close()
			End If
		End Try
		Return BaixaRecebivelCartaoBO
	End Function

	''' <summary>
	''' Same mapping as Consultar, but it neither opens nor closes the connection, so it runs on
	''' whatever state the shared BDados already has. It still performs the permission check, which
	''' also goes through BDados.
	''' </summary>
	Friend Function _consultar(Optional ByVal CdBaixaRecebivelCartao As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of BaixaRecebivelCartaoBO)
		Dim BaixaRecebivelCartaoDAL As IBaixaRecebivelCartaoDAL = FabricaDeDados.FabricarBaixaRecebivelCartaoDAL()
		Dim LeitorDR As System.Data.Common.DbDataReader = Nothing
		Dim BaixaRecebivelCartaoBO As New List(Of BaixaRecebivelCartaoBO)
		Try
			If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			LeitorDR = BaixaRecebivelCartaoDAL._consultar(BDados, CdBaixaRecebivelCartao, CdPessoaUsuaria)
			While LeitorDR.Read()
				Dim BaixaRecebivelCartaoBOAux As New BaixaRecebivelCartaoBO(BDados)
				With BaixaRecebivelCartaoBOAux
					If LeitorDR("Cd_BaixaRecebivelCartao") IsNot DBNull.Value Then
						.CdBaixaRecebivelCartao = CType(LeitorDR("Cd_BaixaRecebivelCartao"), Integer)
					Else
						.CdBaixaRecebivelCartao = 0
					End If
					If LeitorDR("Cd_PessoaUsuaria") IsNot DBNull.Value Then
						.CdPessoaUsuaria = CType(LeitorDR("Cd_PessoaUsuaria"), Integer)
					Else
						.CdPessoaUsuaria = 0
					End If
					If LeitorDR("Cd_RecebivelCartao") IsNot DBNull.Value Then
						.CdRecebivelCartao = CType(LeitorDR("Cd_RecebivelCartao"), Integer)
					Else
						.CdRecebivelCartao = 0
					End If
					If LeitorDR("Dt_Recebimento") IsNot DBNull.Value Then
						.DtRecebimento = CType(LeitorDR("Dt_Recebimento"), Date)
					Else
						.DtRecebimento = Nothing
					End If
					If LeitorDR("Ic_Atualizar") IsNot DBNull.Value Then
						.IcAtualizar = CType(LeitorDR("Ic_Atualizar"), Boolean)
					Else
						.IcAtualizar = False
					End If
					If LeitorDR("Ic_Sincronizado") IsNot DBNull.Value Then
						.IcSincronizado = CType(LeitorDR("Ic_Sincronizado"), Boolean)
					Else
						.IcSincronizado = False
					End If
					If LeitorDR("No_TipoBaixaRecebivelCartao") IsNot DBNull.Value Then
						.NoTipoBaixaRecebivelCartao = CType(LeitorDR("No_TipoBaixaRecebivelCartao"), Integer)
					Else
						.NoTipoBaixaRecebivelCartao = 0
					End If
					If LeitorDR("Vl_Ajuste") IsNot DBNull.Value Then
						.VlAjuste = CType(LeitorDR("Vl_Ajuste"), Decimal)
					Else
						.VlAjuste = 0
					End If
					If LeitorDR("Vl_Desconto") IsNot DBNull.Value Then
						.VlDesconto = CType(LeitorDR("Vl_Desconto"), Decimal)
					Else
						.VlDesconto = 0
					End If
					If LeitorDR("Vl_JurosAntecipacao") IsNot DBNull.Value Then
						.VlJurosAntecipacao = CType(LeitorDR("Vl_JurosAntecipacao"), Decimal)
					Else
						.VlJurosAntecipacao = 0
					End If
					If LeitorDR("Vl_Recebido") IsNot DBNull.Value Then
						.VlRecebido = CType(LeitorDR("Vl_Recebido"), Decimal)
					Else
						.VlRecebido = 0
					End If
					If LeitorDR("No_CheckSum") IsNot DBNull.Value Then
						.NoCheckSum = CType(LeitorDR("No_CheckSum"), Integer)
					Else
						.NoCheckSum = 0
					End If
				End With
				BaixaRecebivelCartaoBO.Add(BaixaRecebivelCartaoBOAux)
			End While
		Catch ex As Exception
			Throw ex
		Finally
			' Only the reader is closed here; the connection stays as the caller left it.
			If LeitorDR Is Nothing = False Then
				LeitorDR.Close()
			End If
		End Try
		Return BaixaRecebivelCartaoBO
	End Function

	''' <summary>
	''' Connection-neutral twin of Obter. It has the same guard against both codes being 0 and
	''' returns Nothing when no row is found.
	''' </summary>
	Friend Function _obter(ByRef CdBaixaRecebivelCartao As Integer, ByRef CdPessoaUsuaria As Integer) As BaixaRecebivelCartaoBO
		If CdBaixaRecebivelCartao = 0 And CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da BaixaRecebivelCartao, não foi informado o código para pesquisa")
		Dim BaixaRecebivelCartaoDAL As IBaixaRecebivelCartaoDAL = FabricaDeDados.FabricarBaixaRecebivelCartaoDAL()
		Dim LeitorDR As System.Data.Common.DbDataReader
		Dim BaixaRecebivelCartaoBO As BaixaRecebivelCartaoBO = Nothing
		Try
			If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			LeitorDR = BaixaRecebivelCartaoDAL._obter(BDados, CdBaixaRecebivelCartao, CdPessoaUsuaria)
			If LeitorDR.Read() Then
				Dim BaixaRecebivelCartaoBOAux As New BaixaRecebivelCartaoBO(BDados)
				With BaixaRecebivelCartaoBOAux
					If LeitorDR("Cd_BaixaRecebivelCartao") IsNot DBNull.Value Then
						.CdBaixaRecebivelCartao = CType(LeitorDR("Cd_BaixaRecebivelCartao"), Integer)
					Else
						.CdBaixaRecebivelCartao = 0
					End If
					If LeitorDR("Cd_PessoaUsuaria") IsNot DBNull.Value Then
						.CdPessoaUsuaria = CType(LeitorDR("Cd_PessoaUsuaria"), Integer)
					Else
						.CdPessoaUsuaria = 0
					End If
					If LeitorDR("Cd_RecebivelCartao") IsNot DBNull.Value Then
						.CdRecebivelCartao = CType(LeitorDR("Cd_RecebivelCartao"), Integer)
					Else
						.CdRecebivelCartao = 0
					End If
					If LeitorDR("Dt_Recebimento") IsNot DBNull.Value Then
						.DtRecebimento = CType(LeitorDR("Dt_Recebimento"), Date)
					Else
						.DtRecebimento = Nothing
					End If
					If LeitorDR("Ic_Atualizar") IsNot DBNull.Value Then
						.IcAtualizar = CType(LeitorDR("Ic_Atualizar"), Boolean)
					Else
						.IcAtualizar = False
					End If
					If LeitorDR("Ic_Sincronizado") IsNot DBNull.Value Then
						.IcSincronizado = CType(LeitorDR("Ic_Sincronizado"), Boolean)
					Else
						.IcSincronizado = False
					End If
					If LeitorDR("No_TipoBaixaRecebivelCartao") IsNot DBNull.Value Then
						.NoTipoBaixaRecebivelCartao = CType(LeitorDR("No_TipoBaixaRecebivelCartao"), Integer)
					Else
						.NoTipoBaixaRecebivelCartao = 0
					End If
					If LeitorDR("Vl_Ajuste") IsNot DBNull.Value Then
						.VlAjuste = CType(LeitorDR("Vl_Ajuste"), Decimal)
					Else
						.VlAjuste = 0
					End If
					If LeitorDR("Vl_Desconto") IsNot DBNull.Value Then
						.VlDesconto = CType(LeitorDR("Vl_Desconto"), Decimal)
					Else
						.VlDesconto = 0
					End If
					If LeitorDR("Vl_JurosAntecipacao") IsNot DBNull.Value Then
						.VlJurosAntecipacao = CType(LeitorDR("Vl_JurosAntecipacao"), Decimal)
					Else
						.VlJurosAntecipacao = 0
					End If
					If LeitorDR("Vl_Recebido") IsNot DBNull.Value Then
						.VlRecebido = CType(LeitorDR("Vl_Recebido"), Decimal)
					Else
						.VlRecebido = 0
					End If
					If LeitorDR("No_CheckSum") IsNot DBNull.Value Then
						.NoCheckSum = CType(LeitorDR("No_CheckSum"), Integer)
					Else
						.NoCheckSum = 0
					End If
				End With
				BaixaRecebivelCartaoBO = BaixaRecebivelCartaoBOAux
			End If
		Catch ex As Exception
			Throw ex
		Finally
			If LeitorDR Is Nothing = False Then
				LeitorDR.Close()
			End If
		End Try
		Return BaixaRecebivelCartaoBO
	End Function

	''' <summary>
	''' Saves a batch as one unit: permission is checked first on its own short connection, and the
	''' writes then run inside the scope.
	''' </summary>
	Public Sub Salvar(ByRef BaixaRecebivelCartaoBO As List(Of BaixaRecebivelCartaoBO))
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			' Closed before the scope starts, so the reopen that follows happens inside the
			' transaction and the saves run under it.
			BDados.FecharConexao()
			' RequiresNew starts a separate transaction even when the caller already has an
			' ambient one, so this batch commits or rolls back on its own.
			Using Tr As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				For Each Item As BaixaRecebivelCartaoBO In BaixaRecebivelCartaoBO
					' Only items flagged FoiAtualizado are written. For example, in a list of
					' three where only the second changed, a single _salvar call runs.
					If Item.FoiAtualizado = True Then
						' Points the item at this class's BDados before saving, since it may have
						' been built with another instance.
						Item.DefinirBDados(BDados)
						Item._salvar()
					End If
				Next
				' Complete is reached only if every _salvar succeeded. An exception skips it, and
				' disposing the scope at End Using then rolls back the items already saved.
				Tr.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			' Closes the connection reopened inside the scope, on both success and failure.
			BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Single-item version: it saves unconditionally, without looking at FoiAtualizado, under its
	''' own RequiresNew scope.
	''' </summary>
	Public Sub Salvar(ByRef BaixaRecebivelCartaoBO As BaixaRecebivelCartaoBO)
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			BDados.FecharConexao()
			Using Tr As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				BaixaRecebivelCartaoBO.DefinirBDados(BDados)
				BaixaRecebivelCartaoBO._salvar()
				Tr.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Returns an empty BO bound to BDados after checking the Alterar key, not Incluir. Finally
	''' closes the connection once the Return value is built, so the BO holds a closed connection
	''' until a later call reopens it.
	''' </summary>
	Public Function Novo() As BaixaRecebivelCartaoBO
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			Return New BaixaRecebivelCartaoBO(BDados)
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function

	''' <summary>
	''' Inserts one BO and returns the integer from its _incluir. Unlike Salvar and Excluir, no
	''' TransactionScope is created here.
	''' </summary>
	Public Function Incluir(ByRef BaixaRecebivelCartao As BaixaRecebivelCartaoBO) As Integer
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Incluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
			BaixaRecebivelCartao.DefinirBDados(BDados)
			Return BaixaRecebivelCartao._incluir()
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function


	''' <summary>
	''' Updates one BO through _alterar on the open connection, again without a TransactionScope.
	''' </summary>
	Public Sub Alterar(ByRef BaixaRecebivelCartao As BaixaRecebivelCartaoBO)
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			BaixaRecebivelCartao.DefinirBDados(BDados)
			BaixaRecebivelCartao._alterar()
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub


	''' <summary>
	''' Deletes every item in the list, whatever its FoiAtualizado flag. All deletes run inside one
	''' RequiresNew scope, so a failure on any item undoes the deletions before it.
	''' </summary>
	Public Sub Excluir(ByRef BaixaRecebivelCartaoBO As List(Of BaixaRecebivelCartaoBO), Optional ByVal IcSincronizando As Boolean = False)
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Excluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			BDados.FecharConexao()
			Using Tr As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				For Each Item As BaixaRecebivelCartaoBO In BaixaRecebivelCartaoBO
					Item.DefinirBDados(BDados)
					Item._excluir()
				Next
				Tr.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub


	''' <summary>
	''' Single-item delete using the same sequence as the list overload: check, close, then reopen
	''' inside the scope.
	''' </summary>
	Public Sub Excluir(ByRef BaixaRecebivelCartaoBO As BaixaRecebivelCartaoBO, Optional ByVal IcSincronizando As Boolean = False)
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Excluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			BDados.FecharConexao()
			Using Tr As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				BaixaRecebivelCartaoBO.DefinirBDados(BDados)
				BaixaRecebivelCartaoBO._excluir()
				Tr.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Resolves the user, then maps the operation key to a permission. The five known keys
	''' (Consultar, Incluir, Alterar, Excluir, Imprimir) all return True. Any other key throws
	''' ErroGenericoException instead of returning False.
	''' </summary>
	Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
		Dim flAcessoPermitido As Boolean = False
		Dim usuarioBO As UsuarioBO
		' Runs before the Select, so a failed user lookup throws for every key. It goes through
		' BDados, which is why public callers open the connection before calling here.
		usuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
		Select Case dsMetodo
			Case "Consultar"
				flAcessoPermitido = True
			Case "Incluir"
				flAcessoPermitido = True
			Case "Alterar"
				flAcessoPermitido = True
			Case "Excluir"
				flAcessoPermitido = True
			Case "Imprimir"
				flAcessoPermitido = True
			Case Else
				Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
		End Select
		Return flAcessoPermitido
	End Function

End Class
