' Reads and writes work-schedule records for one user, guarding every public operation with a
' permission check. Each instance holds one BancoDeDados, either built from a system module in the
' public constructor or handed in by the Friend constructor, plus the UsuarioVO whose rights are
' checked. Public methods open the connection, call _acessoPermitido, do their work, and close the
' connection in Finally; the Friend _consultar and _obter skip opening and closing, so they rely
' on a connection the caller has already opened. Reads turn each row of a DbDataReader from
' IHorarioTrabalhoDAL into a HorarioTrabalhoBO bound to the same BancoDeDados. Writes hand each
' HorarioTrabalhoBO that same BancoDeDados through DefinirBDados and then call its own _salvar,
' _incluir, _alterar or _excluir; the save and delete calls run inside a new TransactionScope.
Imports BriviLio.Valor.Comum

Public Class HorarioTrabalhoBP
	''' <summary>
	''' _BDados: Conexao com o banco ao criar a classe jà cria a conexao
	''' </summary>
	Private _BDados As BancoDeDados
	''' <summary>
	''' User identity passed to Contexto._obterUsuario on every permission check; it is kept as
	''' given and never replaced after construction.
	''' </summary>
	Private _usuarioVO As UsuarioVO

	''' <summary>
	''' Always throws, so no instance can exist without a module and a user; callers must use one of
	''' the other two constructors.
	''' </summary>
	Public Sub New()
		Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe HorarioTrabalhoBP sem informar o módulo do Sistema")
	End Sub

	''' <summary>
	''' Builds a dedicated BancoDeDados for the given module, always passing an empty string as the
	''' second argument; the user is stored for later permission checks.
	''' </summary>
	Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema,
				   ByRef UsuarioVO As UsuarioVO)
		' Each listed module maps to a BancoDeDados for that same module; a value with no matching
		' Case leaves _BDados as Nothing.
		Select Case NoModuloSistema
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.INTERNET
				Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.INTERNET, "")
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Web_Empresa
				Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Web_Empresa, "")
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.RE
				Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.RE, "")
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.CR
				Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.CR, "")
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.CobrancaBancaria
				Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.CobrancaBancaria, "")
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.MovimentacaoBancaria
				Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.MovimentacaoBancaria, "")
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Folha
				Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Folha, "")
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.FiscalServico
				Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.FiscalServico, "")
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Faturamento
				Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Faturamento, "")
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.CaixaBanco
				Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.CaixaBanco, "")
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ControleDeVeiculos
				Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ControleDeVeiculos, "")
		End Select
		Me._usuarioVO = UsuarioVO
	End Sub

	''' <summary>
	''' Reuses the caller's BancoDeDados instead of creating one, so this object and the caller work
	''' on the same instance and share its open or closed state.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
		Me._BDados = BDados
		Me._usuarioVO = UsuarioVO
	End Sub

	Public ReadOnly Property BDados As BancoDeDados
		Get
			Return Me._BDados
		End Get
	End Property

	Public ReadOnly Property usuarioVO As UsuarioVO
		Get
			Return Me._usuarioVO
		End Get
	End Property

	Public Event AndamentoHorarioTrabalho(ByVal DsAndamento As String)

	''' <summary>
	''' Consulta de HorarioTrabalho
	''' </summary>
	''' <param name="CdHorarioTrabalho">Código do HorarioTrabalho</param>
	Public Function Consultar(Optional ByVal CdHorarioTrabalho As Integer = Nothing,
							  Optional ByVal CdPessoaUsuaria As Integer = Nothing) As List(Of HorarioTrabalhoBO)
		' Returns every row the DAL finds for the two filters as a new list, empty when no row
		' matches; a default argument of Nothing arrives as 0 for each Integer filter.
		Dim IHorarioTrabalhoDAL As IHorarioTrabalhoDAL = FabricaDeDados.FabricarHorarioTrabalhoDAL()
		Dim RsHorarioTrabalho As Data.Common.DbDataReader = Nothing
		Dim ListaHorarioTrabalho As List(Of HorarioTrabalhoBO) = New List(Of HorarioTrabalhoBO)

		Try
			' The connection is opened before the permission check because _acessoPermitido passes
			' BDados to Contexto._obterUsuario.
			Me.BDados.AbrirConexao()

			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			' The reader comes from the DAL and is read forward once; each Read call moves to the
			' next row until it returns False.
			RsHorarioTrabalho = IHorarioTrabalhoDAL._consultar(Me.BDados, CdHorarioTrabalho, CdPessoaUsuaria)
			Do While RsHorarioTrabalho.Read()
				Dim HorarioTrabalhoBO As HorarioTrabalhoBO
				HorarioTrabalhoBO = New HorarioTrabalhoBO(Me.BDados)
				With HorarioTrabalhoBO
					' Each column is tested for DBNull before the cast, because CType on
					' DBNull.Value would throw; a null falls back to the type's default, so a null
					' Cd_HorarioTrabalho gives 0, the same as a stored 0.
					If RsHorarioTrabalho.Item("Cd_HorarioTrabalho") IsNot DBNull.Value Then
						.CdHorarioTrabalho = CType(RsHorarioTrabalho.Item("Cd_HorarioTrabalho"), Integer)
					Else
						.CdHorarioTrabalho = CType(Nothing, Integer)
					End If
					If RsHorarioTrabalho.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
						.CdPessoaUsuaria = CType(RsHorarioTrabalho.Item("Cd_PessoaUsuaria"), Integer)
					Else
						.CdPessoaUsuaria = CType(Nothing, Integer)
					End If
					If RsHorarioTrabalho.Item("Hr_Final_AI") IsNot DBNull.Value Then
						' A null time column becomes Nothing, which for a Date is its minimum
						' value (midnight of 1/1/0001), not an empty value.
						.HrFinalAI = CType(RsHorarioTrabalho.Item("Hr_Final_AI"), Date)
					Else
						.HrFinalAI = Nothing
					End If
					If RsHorarioTrabalho.Item("Hr_Final_DI") IsNot DBNull.Value Then
						.HrFinalDI = CType(RsHorarioTrabalho.Item("Hr_Final_DI"), Date)
					Else
						.HrFinalDI = Nothing
					End If
					If RsHorarioTrabalho.Item("Hr_Inicial_AI") IsNot DBNull.Value Then
						.HrInicialAI = CType(RsHorarioTrabalho.Item("Hr_Inicial_AI"), Date)
					Else
						.HrInicialAI = Nothing
					End If
					If RsHorarioTrabalho.Item("Hr_Inicial_DI") IsNot DBNull.Value Then
						.HrInicialDI = CType(RsHorarioTrabalho.Item("Hr_Inicial_DI"), Date)
					Else
						.HrInicialDI = Nothing
					End If
					If RsHorarioTrabalho.Item("Ic_Sincronizado") IsNot DBNull.Value Then
						.IcSincronizado = CType(RsHorarioTrabalho.Item("Ic_Sincronizado"), Boolean)
					Else
						' A null Ic_Sincronizado reads as False, so callers cannot tell a null
						' from a stored False.
						.IcSincronizado = CType(Nothing, Boolean)
					End If
					If RsHorarioTrabalho.Item("Qt_DivisaoDaJornadaDiaria") IsNot DBNull.Value Then
						' Qt_DivisaoDaJornadaDiaria is cast to Byte, so the stored value must fit
						' 0 to 255 or the cast throws.
						.QtDivisaoDaJornadaDiaria = CType(RsHorarioTrabalho.Item("Qt_DivisaoDaJornadaDiaria"), Byte)
					Else
						.QtDivisaoDaJornadaDiaria = CType(Nothing, Byte)
					End If
					If RsHorarioTrabalho.Item("Qt_MinutosIntervaloDiluido") IsNot DBNull.Value Then
						.QtMinutosIntervaloDiluido = CType(RsHorarioTrabalho.Item("Qt_MinutosIntervaloDiluido"), Integer)
					Else
						.QtMinutosIntervaloDiluido = CType(Nothing, Integer)
					End If
					If RsHorarioTrabalho.Item("Qt_MinutosPermanenciaEmpresa") IsNot DBNull.Value Then
						.QtMinutosPermanenciaEmpresa = CType(RsHorarioTrabalho.Item("Qt_MinutosPermanenciaEmpresa"), Integer)
					Else
						.QtMinutosPermanenciaEmpresa = CType(Nothing, Integer)
					End If
					If RsHorarioTrabalho.Item("Qt_MinutosTrabalhado") IsNot DBNull.Value Then
						.QtMinutosTrabalhado = CType(RsHorarioTrabalho.Item("Qt_MinutosTrabalhado"), Integer)
					Else
						.QtMinutosTrabalhado = CType(Nothing, Integer)
					End If
					If RsHorarioTrabalho.Item("Ds_HorarioTrabalho") IsNot DBNull.Value Then
						.DsHorarioTrabalho = CType(RsHorarioTrabalho.Item("Ds_HorarioTrabalho"), String)
					Else
						' A null description becomes String.Empty rather than Nothing, so callers
						' can use the text without a null test.
						.DsHorarioTrabalho = String.Empty
					End If
					If RsHorarioTrabalho.Item("No_CheckSum") IsNot DBNull.Value Then
						.NoCheckSum = CType(RsHorarioTrabalho.Item("No_CheckSum"), Integer)
					Else
						.NoCheckSum = CType(Nothing, Integer)
					End If
				End With
				' Each BO is created with Me.BDados, so every returned object shares this
				' instance's database object.
				ListaHorarioTrabalho.Add(HorarioTrabalhoBO)
			Loop
		Catch ex As Exception
			Throw ex
		Finally
			' Runs on success and on error alike, so the connection opened above is always closed
			' once the read ends or fails.
			Me.BDados.FecharConexao()
			If RsHorarioTrabalho IsNot Nothing Then
				RsHorarioTrabalho.Close()
			End If
		End Try

		Return ListaHorarioTrabalho
	End Function

	''' <summary>
	''' Returns the first matching row as a HorarioTrabalhoBO, or Nothing when the DAL returns no
	''' row.
	''' </summary>
	Public Function Obter(ByRef CdHorarioTrabalho As Integer, ByRef CdPessoaUsuaria As Integer) As HorarioTrabalhoBO
		' Throws only when both codes are 0: Obter(0, 0) fails here, while Obter(0, 7) or Obter(3,
		' 0) go on to the DAL with the zero code passed as is.
		If CdHorarioTrabalho = Nothing And CdPessoaUsuaria = Nothing Then
			Throw New Exception("Erro na consulta da HorarioTrabalho, não foi informado o código para pesquisa")
		End If

		Dim IHorarioTrabalhoDAL As IHorarioTrabalhoDAL = FabricaDeDados.FabricarHorarioTrabalhoDAL()
		Dim RsHorarioTrabalho As Data.Common.DbDataReader = Nothing
		Dim HorarioTrabalhoBO As HorarioTrabalhoBO = Nothing
		Try
			Me.BDados.AbrirConexao()

			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			RsHorarioTrabalho = IHorarioTrabalhoDAL._obter(Me.BDados, CdHorarioTrabalho, CdPessoaUsuaria)
			' Only one Read is made, so if the DAL returns several rows only the first is mapped
			' and the rest are ignored.
			If RsHorarioTrabalho.Read Then


				HorarioTrabalhoBO = New HorarioTrabalhoBO(me.BDados)
				With HorarioTrabalhoBO
					If RsHorarioTrabalho.Item("Cd_HorarioTrabalho") IsNot DBNull.Value Then
						.CdHorarioTrabalho = CType(RsHorarioTrabalho.Item("Cd_HorarioTrabalho"), Integer)
					Else
						.CdHorarioTrabalho = CType(Nothing, Integer)
					End If
					If RsHorarioTrabalho.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
						.CdPessoaUsuaria = CType(RsHorarioTrabalho.Item("Cd_PessoaUsuaria"), Integer)
					Else
						.CdPessoaUsuaria = CType(Nothing, Integer)
					End If
					If RsHorarioTrabalho.Item("Hr_Final_AI") IsNot DBNull.Value Then
						.HrFinalAI = CType(RsHorarioTrabalho.Item("Hr_Final_AI"), Date)
					Else
						.HrFinalAI = Nothing
					End If
					If RsHorarioTrabalho.Item("Hr_Final_DI") IsNot DBNull.Value Then
						.HrFinalDI = CType(RsHorarioTrabalho.Item("Hr_Final_DI"), Date)
					Else
						.HrFinalDI = Nothing
					End If
					If RsHorarioTrabalho.Item("Hr_Inicial_AI") IsNot DBNull.Value Then
						.HrInicialAI = CType(RsHorarioTrabalho.Item("Hr_Inicial_AI"), Date)
					Else
						.HrInicialAI = Nothing
					End If
					If RsHorarioTrabalho.Item("Hr_Inicial_DI") IsNot DBNull.Value Then
						.HrInicialDI = CType(RsHorarioTrabalho.Item("Hr_Inicial_DI"), Date)
					Else
						.HrInicialDI = Nothing
					End If
					If RsHorarioTrabalho.Item("Ic_Sincronizado") IsNot DBNull.Value Then
						.IcSincronizado = CType(RsHorarioTrabalho.Item("Ic_Sincronizado"), Boolean)
					Else
						.IcSincronizado = CType(Nothing, Boolean)
					End If
					If RsHorarioTrabalho.Item("Qt_DivisaoDaJornadaDiaria") IsNot DBNull.Value Then
						.QtDivisaoDaJornadaDiaria = CType(RsHorarioTrabalho.Item("Qt_DivisaoDaJornadaDiaria"), Byte)
					Else
						.QtDivisaoDaJornadaDiaria = CType(Nothing, Byte)
					End If
					If RsHorarioTrabalho.Item("Qt_MinutosIntervaloDiluido") IsNot DBNull.Value Then
						.QtMinutosIntervaloDiluido = CType(RsHorarioTrabalho.Item("Qt_MinutosIntervaloDiluido"), Integer)
					Else
						.QtMinutosIntervaloDiluido = CType(Nothing, Integer)
					End If
					If RsHorarioTrabalho.Item("Qt_MinutosPermanenciaEmpresa") IsNot DBNull.Value Then
						.QtMinutosPermanenciaEmpresa = CType(RsHorarioTrabalho.Item("Qt_MinutosPermanenciaEmpresa"), Integer)
					Else
						.QtMinutosPermanenciaEmpresa = CType(Nothing, Integer)
					End If
					If RsHorarioTrabalho.Item("Qt_MinutosTrabalhado") IsNot DBNull.Value Then
						.QtMinutosTrabalhado = CType(RsHorarioTrabalho.Item("Qt_MinutosTrabalhado"), Integer)
					Else
						.QtMinutosTrabalhado = CType(Nothing, Integer)
					End If
					If RsHorarioTrabalho.Item("Ds_HorarioTrabalho") IsNot DBNull.Value Then
						.DsHorarioTrabalho = CType(RsHorarioTrabalho.Item("Ds_HorarioTrabalho"), String)
					Else
						.DsHorarioTrabalho = String.Empty
					End If
					If RsHorarioTrabalho.Item("No_CheckSum") IsNot DBNull.Value Then
						.NoCheckSum = CType(RsHorarioTrabalho.Item("No_CheckSum"), Integer)
					Else
						.NoCheckSum = CType(Nothing, Integer)
					End If
				End With
			End If
		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
			If RsHorarioTrabalho IsNot Nothing Then
				RsHorarioTrabalho.Close()
			End If
		End Try

		' Still Nothing when Read found no row, so callers must test for Nothing before using the
		' result.
		Return HorarioTrabalhoBO
	End Function

	''' <summary>
	''' Consulta de HorarioTrabalho
	''' </summary>
	''' <param name="CdHorarioTrabalho">Código do HorarioTrabalho</param>
	Friend Function _consultar(Optional ByVal CdHorarioTrabalho As Integer = Nothing,
							   Optional ByVal CdPessoaUsuaria As Integer = Nothing) As List(Of HorarioTrabalhoBO)
		' Same mapping as Consultar, but it neither opens nor closes the connection; the caller
		' must have BDados open first, and the connection stays in whatever state the caller left
		' it.
		Dim IHorarioTrabalhoDAL As IHorarioTrabalhoDAL = FabricaDeDados.FabricarHorarioTrabalhoDAL()
		Dim RsHorarioTrabalho As Data.Common.DbDataReader = Nothing
		Dim ListaHorarioTrabalho As List(Of HorarioTrabalhoBO) = New List(Of HorarioTrabalhoBO)

		Try

			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			RsHorarioTrabalho = IHorarioTrabalhoDAL._consultar(Me.BDados, CdHorarioTrabalho, CdPessoaUsuaria)
			Do While RsHorarioTrabalho.Read()
				Dim HorarioTrabalhoBO As HorarioTrabalhoBO
				HorarioTrabalhoBO = New HorarioTrabalhoBO(Me.BDados)
				With HorarioTrabalhoBO
					If RsHorarioTrabalho.Item("Cd_HorarioTrabalho") IsNot DBNull.Value Then
						.CdHorarioTrabalho = CType(RsHorarioTrabalho.Item("Cd_HorarioTrabalho"), Integer)
					Else
						.CdHorarioTrabalho = CType(Nothing, Integer)
					End If
					If RsHorarioTrabalho.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
						.CdPessoaUsuaria = CType(RsHorarioTrabalho.Item("Cd_PessoaUsuaria"), Integer)
					Else
						.CdPessoaUsuaria = CType(Nothing, Integer)
					End If
					If RsHorarioTrabalho.Item("Hr_Final_AI") IsNot DBNull.Value Then
						.HrFinalAI = CType(RsHorarioTrabalho.Item("Hr_Final_AI"), Date)
					Else
						.HrFinalAI = Nothing
					End If
					If RsHorarioTrabalho.Item("Hr_Final_DI") IsNot DBNull.Value Then
						.HrFinalDI = CType(RsHorarioTrabalho.Item("Hr_Final_DI"), Date)
					Else
						.HrFinalDI = Nothing
					End If
					If RsHorarioTrabalho.Item("Hr_Inicial_AI") IsNot DBNull.Value Then
						.HrInicialAI = CType(RsHorarioTrabalho.Item("Hr_Inicial_AI"), Date)
					Else
						.HrInicialAI = Nothing
					End If
					If RsHorarioTrabalho.Item("Hr_Inicial_DI") IsNot DBNull.Value Then
						.HrInicialDI = CType(RsHorarioTrabalho.Item("Hr_Inicial_DI"), Date)
					Else
						.HrInicialDI = Nothing
					End If
					If RsHorarioTrabalho.Item("Ic_Sincronizado") IsNot DBNull.Value Then
						.IcSincronizado = CType(RsHorarioTrabalho.Item("Ic_Sincronizado"), Boolean)
					Else
						.IcSincronizado = CType(Nothing, Boolean)
					End If
					If RsHorarioTrabalho.Item("Qt_DivisaoDaJornadaDiaria") IsNot DBNull.Value Then
						.QtDivisaoDaJornadaDiaria = CType(RsHorarioTrabalho.Item("Qt_DivisaoDaJornadaDiaria"), Byte)
					Else
						.QtDivisaoDaJornadaDiaria = CType(Nothing, Byte)
					End If
					If RsHorarioTrabalho.Item("Qt_MinutosIntervaloDiluido") IsNot DBNull.Value Then
						.QtMinutosIntervaloDiluido = CType(RsHorarioTrabalho.Item("Qt_MinutosIntervaloDiluido"), Integer)
					Else
						.QtMinutosIntervaloDiluido = CType(Nothing, Integer)
					End If
					If RsHorarioTrabalho.Item("Qt_MinutosPermanenciaEmpresa") IsNot DBNull.Value Then
						.QtMinutosPermanenciaEmpresa = CType(RsHorarioTrabalho.Item("Qt_MinutosPermanenciaEmpresa"), Integer)
					Else
						.QtMinutosPermanenciaEmpresa = CType(Nothing, Integer)
					End If
					If RsHorarioTrabalho.Item("Qt_MinutosTrabalhado") IsNot DBNull.Value Then
						.QtMinutosTrabalhado = CType(RsHorarioTrabalho.Item("Qt_MinutosTrabalhado"), Integer)
					Else
						.QtMinutosTrabalhado = CType(Nothing, Integer)
					End If
					If RsHorarioTrabalho.Item("Ds_HorarioTrabalho") IsNot DBNull.Value Then
						.DsHorarioTrabalho = CType(RsHorarioTrabalho.Item("Ds_HorarioTrabalho"), String)
					Else
						.DsHorarioTrabalho = String.Empty
					End If
					If RsHorarioTrabalho.Item("No_CheckSum") IsNot DBNull.Value Then
						.NoCheckSum = CType(RsHorarioTrabalho.Item("No_CheckSum"), Integer)
					Else
						.NoCheckSum = CType(Nothing, Integer)
					End If
				End With
				ListaHorarioTrabalho.Add(HorarioTrabalhoBO)
			Loop
		Catch ex As Exception
			Throw ex
		Finally
			' Only the reader is closed here; the connection belongs to the caller.
			If RsHorarioTrabalho IsNot Nothing Then
				RsHorarioTrabalho.Close()
			End If
		End Try

		Return ListaHorarioTrabalho
	End Function

	''' <summary>
	''' Same lookup and both-zero rule as Obter, without opening or closing the connection, so it
	''' must run while the caller holds BDados open.
	''' </summary>
	Friend Function _obter(ByRef CdHorarioTrabalho As Integer, ByRef CdPessoaUsuaria As Integer) As HorarioTrabalhoBO
		If CdHorarioTrabalho = Nothing And CdPessoaUsuaria = Nothing Then
			Throw New Exception("Erro na consulta da HorarioTrabalho, não foi informado o código para pesquisa")
		End If

		Dim IHorarioTrabalhoDAL As IHorarioTrabalhoDAL = FabricaDeDados.FabricarHorarioTrabalhoDAL()
		Dim RsHorarioTrabalho As Data.Common.DbDataReader = Nothing
		Dim HorarioTrabalhoBO As HorarioTrabalhoBO = Nothing
		Try

			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			RsHorarioTrabalho = IHorarioTrabalhoDAL._obter(Me.BDados, CdHorarioTrabalho, CdPessoaUsuaria)
			' When no row is returned the result stays Nothing.
			If RsHorarioTrabalho.Read Then


				HorarioTrabalhoBO = New HorarioTrabalhoBO(me.BDados)
				With HorarioTrabalhoBO
					If RsHorarioTrabalho.Item("Cd_HorarioTrabalho") IsNot DBNull.Value Then
						.CdHorarioTrabalho = CType(RsHorarioTrabalho.Item("Cd_HorarioTrabalho"), Integer)
					Else
						.CdHorarioTrabalho = CType(Nothing, Integer)
					End If
					If RsHorarioTrabalho.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
						.CdPessoaUsuaria = CType(RsHorarioTrabalho.Item("Cd_PessoaUsuaria"), Integer)
					Else
						.CdPessoaUsuaria = CType(Nothing, Integer)
					End If
					If RsHorarioTrabalho.Item("Hr_Final_AI") IsNot DBNull.Value Then
						.HrFinalAI = CType(RsHorarioTrabalho.Item("Hr_Final_AI"), Date)
					Else
						.HrFinalAI = Nothing
					End If
					If RsHorarioTrabalho.Item("Hr_Final_DI") IsNot DBNull.Value Then
						.HrFinalDI = CType(RsHorarioTrabalho.Item("Hr_Final_DI"), Date)
					Else
						.HrFinalDI = Nothing
					End If
					If RsHorarioTrabalho.Item("Hr_Inicial_AI") IsNot DBNull.Value Then
						.HrInicialAI = CType(RsHorarioTrabalho.Item("Hr_Inicial_AI"), Date)
					Else
						.HrInicialAI = Nothing
					End If
					If RsHorarioTrabalho.Item("Hr_Inicial_DI") IsNot DBNull.Value Then
						.HrInicialDI = CType(RsHorarioTrabalho.Item("Hr_Inicial_DI"), Date)
					Else
						.HrInicialDI = Nothing
					End If
					If RsHorarioTrabalho.Item("Ic_Sincronizado") IsNot DBNull.Value Then
						.IcSincronizado = CType(RsHorarioTrabalho.Item("Ic_Sincronizado"), Boolean)
					Else
						.IcSincronizado = CType(Nothing, Boolean)
					End If
					If RsHorarioTrabalho.Item("Qt_DivisaoDaJornadaDiaria") IsNot DBNull.Value Then
						.QtDivisaoDaJornadaDiaria = CType(RsHorarioTrabalho.Item("Qt_DivisaoDaJornadaDiaria"), Byte)
					Else
						.QtDivisaoDaJornadaDiaria = CType(Nothing, Byte)
					End If
					If RsHorarioTrabalho.Item("Qt_MinutosIntervaloDiluido") IsNot DBNull.Value Then
						.QtMinutosIntervaloDiluido = CType(RsHorarioTrabalho.Item("Qt_MinutosIntervaloDiluido"), Integer)
					Else
						.QtMinutosIntervaloDiluido = CType(Nothing, Integer)
					End If
					If RsHorarioTrabalho.Item("Qt_MinutosPermanenciaEmpresa") IsNot DBNull.Value Then
						.QtMinutosPermanenciaEmpresa = CType(RsHorarioTrabalho.Item("Qt_MinutosPermanenciaEmpresa"), Integer)
					Else
						.QtMinutosPermanenciaEmpresa = CType(Nothing, Integer)
					End If
					If RsHorarioTrabalho.Item("Qt_MinutosTrabalhado") IsNot DBNull.Value Then
						.QtMinutosTrabalhado = CType(RsHorarioTrabalho.Item("Qt_MinutosTrabalhado"), Integer)
					Else
						.QtMinutosTrabalhado = CType(Nothing, Integer)
					End If
					If RsHorarioTrabalho.Item("Ds_HorarioTrabalho") IsNot DBNull.Value Then
						.DsHorarioTrabalho = CType(RsHorarioTrabalho.Item("Ds_HorarioTrabalho"), String)
					Else
						.DsHorarioTrabalho = String.Empty
					End If
					If RsHorarioTrabalho.Item("No_CheckSum") IsNot DBNull.Value Then
						.NoCheckSum = CType(RsHorarioTrabalho.Item("No_CheckSum"), Integer)
					Else
						.NoCheckSum = CType(Nothing, Integer)
					End If
				End With
			End If
		Catch ex As Exception
			Throw ex
		Finally
			If RsHorarioTrabalho IsNot Nothing Then
				RsHorarioTrabalho.Close()
			End If
		End Try

		Return HorarioTrabalhoBO
	End Function

	''' <summary>
	''' Saves a list of objects in one new transaction: either all changed items are saved or, on
	''' any exception, the scope ends without Complete and none of them is committed.
	''' </summary>
	Public Sub Salvar(ByRef HorarioTrabalhoBO As List(Of HorarioTrabalhoBO))
		Try
			Me.BDados.AbrirConexao()

			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			End If

			' The connection used for the permission check is closed before the TransactionScope
			' starts, so that it is opened again inside the scope below.
			Me.BDados.FecharConexao()

			' RequiresNew starts its own transaction even when the caller is already inside one,
			' so this save commits or rolls back apart from any outer transaction.
			Using TsAtualizarHorarioTrabalho As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
				Me.BDados.AbrirConexao()
				For Each HorarioTrabalho In HorarioTrabalhoBO
					' Items whose FoiAtualizado is False are skipped and never reach _salvar.
					If HorarioTrabalho.FoiAtualizado Then
						' The BO is first pointed at this instance's BancoDeDados so _salvar works
						' through the connection opened inside the scope.
						HorarioTrabalho.DefinirBDados(Me.BDados)
						HorarioTrabalho._salvar()
					End If
				Next
				' Complete is reached only when every _salvar returned without error; leaving the
				' Using block without it rolls the transaction back.
				TsAtualizarHorarioTrabalho.Complete()
			End Using

		Catch ex As Exception
			Throw ex
		Finally
			' Closes the connection reopened inside the scope, and also the first one if the
			' permission check threw.
			Me.BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Single-object version of Salvar: same permission check and same close, reopen and
	''' new-transaction steps, but it calls _salvar without checking FoiAtualizado.
	''' </summary>
	Public Sub Salvar(ByRef HorarioTrabalhoBO As HorarioTrabalhoBO)

		Try
			Me.BDados.AbrirConexao()

			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			End If

			Me.BDados.FecharConexao()
			Using TsAtualizarHorarioTrabalho As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
				Me.BDados.AbrirConexao()
				HorarioTrabalhoBO.DefinirBDados(Me.BDados)
				HorarioTrabalhoBO._salvar()
				TsAtualizarHorarioTrabalho.Complete()
			End Using

		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Apenas instanciar o objeto sem salvar
	''' </summary>
	Public Function Novo() As HorarioTrabalhoBO
		' Checks the Alterar permission, not Incluir, and returns a BO bound to this BancoDeDados
		' without writing anything to the database.
		Try
			Me.BDados.AbrirConexao()
			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			End If
			' The Finally block still runs after this Return, so the returned BO holds a
			' BancoDeDados whose connection is already closed.
			Return New HorarioTrabalhoBO(Me.BDados)
		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Function

	''' <summary>
	''' Inclusão de HorarioTrabalho
	''' </summary>
	''' <param name="HorarioTrabalho">Objeto de negócios de HorarioTrabalho</param>
	Public Function Incluir(ByRef HorarioTrabalho As HorarioTrabalhoBO) As Integer

		' Passes the BO this instance's BancoDeDados, then returns whatever Integer its _incluir
		' returns; no TransactionScope is opened here.
		Try
			Me.BDados.AbrirConexao()

			If Not _acessoPermitido("Incluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
			End If

			HorarioTrabalho.DefinirBDados(Me.BDados)
			Return HorarioTrabalho._incluir()
		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Function

	''' <summary>
	''' Alteração de HorarioTrabalho
	''' </summary>
	''' <param name="HorarioTrabalho">Objeto de negócios de HorarioTrabalho</param>
	Public Sub Alterar(ByRef HorarioTrabalho As HorarioTrabalhoBO)
		' Unlike Salvar and Excluir, the change runs on the already open connection without a
		' TransactionScope of its own.
		Try
			Me.BDados.AbrirConexao()

			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			End If

			HorarioTrabalho.DefinirBDados(Me.BDados)
			HorarioTrabalho._alterar()
		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Exclusão de HorarioTrabalho
	''' </summary>
	''' <param name="HorarioTrabalhoBO">Lista de objetos de negócios de HorarioTrabalho</param>
	Public Sub Excluir(ByRef HorarioTrabalhoBO As List(Of HorarioTrabalhoBO),
					   Optional IcSincronizando As Boolean = False)
		' Deletes every object in the list in one new transaction; there is no FoiAtualizado
		' filter, and an exception on any item leaves the scope without Complete.
		Try
			Me.BDados.AbrirConexao()

			If Not _acessoPermitido("Excluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			End If

			' Closed for the same reason as in Salvar: the connection is reopened inside the new
			' transaction scope.
			Me.BDados.FecharConexao()
			Using TsExcluirHorarioTrabalho As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
				Me.BDados.AbrirConexao()
				For Each HorarioTrabalho In HorarioTrabalhoBO
					HorarioTrabalho.DefinirBDados(Me.BDados)
					HorarioTrabalho._excluir()
				Next
				' Reached only after each _excluir has run without throwing.
				TsExcluirHorarioTrabalho.Complete()
			End Using

		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Exclusão de HorarioTrabalho
	''' </summary>
	''' <param name="HorarioTrabalhoBO">Objeto de negócios de HorarioTrabalho</param>
	Public Sub Excluir(ByRef HorarioTrabalhoBO As HorarioTrabalhoBO,
					   Optional IcSincronizando As Boolean = False)
		' Deletes one object under the same check, close, reopen and RequiresNew transaction steps
		' as the list version.
		Try
			Me.BDados.AbrirConexao()

			If Not _acessoPermitido("Excluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			End If

			Me.BDados.FecharConexao()
			Using TsExcluirHorarioTrabalho As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
				Me.BDados.AbrirConexao()
				HorarioTrabalhoBO.DefinirBDados(Me.BDados)
				HorarioTrabalhoBO._excluir()
				TsExcluirHorarioTrabalho.Complete()
			End Using

		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try


	End Sub

	''' <summary>
	''' Looks up the user through Contexto._obterUsuario, then maps the operation name to a
	''' permission; callers test the result and throw their own error when it is False.
	''' </summary>
	Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

		Dim permitido As Boolean = False
		' This lookup needs BDados, which is why the public methods open the connection before
		' calling here.
		Dim usuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
		' The match is exact and case-sensitive, so "consultar" would fall to Case Else.
		Select Case dsMetodo
			Case "Consultar"
				permitido = True
			Case "Incluir"
				permitido = True
			Case "Alterar"
				permitido = True
			Case "Excluir"
				permitido = True
			Case "Impremir"
				permitido = True
			' Any name other than the five listed throws here instead of returning False, so a
			' caller passing a new operation name gets this exception.
			Case Else
				Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
		End Select

		' Every name that reaches this line is one of the five listed cases, each of which sets
		' True.
		Return permitido

	End Function

End Class
