' Reads and writes CreditoCofinsBO records for a user, checking each operation through
' _acessoPermitido before doing anything else. Reads go through an ICreditoCofinsDAL built by
' FabricaDeDados, and each row of the DbDataReader it returns becomes a CreditoCofinsBO, with
' database nulls mapped to 0 or False. Writes are done by the BO objects themselves, after they
' are bound to this object's BancoDeDados. The public methods open that shared connection
' themselves and close it in Finally, while the Friend _consultar and _obter leave it as the
' caller set it. The batch and single saves and deletes run inside a new TransactionScope, so a
' failure part way leaves none of that call's changes committed.
Imports System.Data.Common
Imports System.Transactions

Public Class CreditoCofinsBP

	''' <summary>
	''' Connection wrapper shared by this object and by every CreditoCofinsBO it creates or binds.
	''' Only the constructors assign it, so it is never replaced afterwards.
	''' </summary>
	Private _BDados As BancoDeDados
	''' <summary>
	''' The user given at construction. _acessoPermitido passes it, together with BDados, to
	''' Contexto._obterUsuario.
	''' </summary>
	Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

	''' <summary>
	''' Always throws, so an instance can only be built through a constructor that names the system
	''' module.
	''' </summary>
	Public Sub New()
		Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe CreditoCofinsBP sem informar o módulo do Sistema")

	End Sub

	''' <summary>
	''' Builds a BancoDeDados for the chosen module, and each Case passes the same module value
	''' through. A module value not listed here leaves _BDados as Nothing, so the instance then has
	''' no connection to use.
	''' </summary>
	Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
		Select Case NoModuloSistema
			Case Comum.Enumerador.ModuloSistema.Cert
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Cert)
			Case Comum.Enumerador.ModuloSistema.nDev
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.nDev)
			Case Comum.Enumerador.ModuloSistema.nfe
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.nfe)
			Case Comum.Enumerador.ModuloSistema.nfe_ob
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.nfe_ob)
			Case Comum.Enumerador.ModuloSistema.nfe_sp
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.nfe_sp)
			Case Comum.Enumerador.ModuloSistema.nfp_sc
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.nfp_sc)
			Case Comum.Enumerador.ModuloSistema.nMan
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.nMan)
			Case Comum.Enumerador.ModuloSistema.nota
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.nota)
			Case Comum.Enumerador.ModuloSistema.Asaas
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Asaas)
			Case Comum.Enumerador.ModuloSistema.pai
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.pai)
			Case Comum.Enumerador.ModuloSistema.nota_ctb
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.nota_ctb)
		End Select
		_usuarioVO = UsuarioVO
	End Sub
	''' <summary>
	''' Reuses a BancoDeDados that another caller inside the assembly already holds, so work done
	''' through this object goes over that caller's connection instead of a new one.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
		_BDados = BDados
		_usuarioVO = UsuarioVO
	End Sub

	''' <summary>
	''' Exposes the shared connection wrapper. The read methods pass this same instance to the DAL
	''' and to every BO they build.
	''' </summary>
	Public ReadOnly Property BDados() As BancoDeDados
		Get
			Return _BDados
		End Get
	End Property

	Public ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
		Get
			Return Me._usuarioVO
		End Get
	End Property

	Public Event AndamentoCreditoCofins(ByVal DsAndamento As String)

	''' <summary>
	''' Lists the records matching five filter values. Each filter defaults to 0 and is passed to
	''' the DAL unchanged; how 0 is treated is up to the DAL's _consultar. The method opens the
	''' connection, checks "Consultar" access, reads every row into a new CreditoCofinsBO and
	''' returns the list. The list is empty when no row comes back.
	''' </summary>
	Public Function Consultar(Optional ByVal CdPessoaUsuaria As Int32 = 0 _
	, Optional ByVal NoAnoApuracao As Int32 = 0 _
	, Optional ByVal NoAnoCredito As Int32 = 0 _
	, Optional ByVal NoMesApuracao As Int32 = 0 _
	, Optional ByVal NoMesCredito As Int32 = 0 _
	) As System.Collections.Generic.List(Of CreditoCofinsBO)
		Dim CreditoCofinsDAL As BriviLio.Valor.ICreditoCofinsDAL = FabricaDeDados.FabricarCreditoCofinsDAL()
		Dim drConsulta As DbDataReader = Nothing
		Dim CreditoCofinsBOCol As New Generic.List(Of BriviLio.Valor.CreditoCofinsBO)

		Try
			' The connection is opened before the access check, and that check passes BDados to
			' Contexto._obterUsuario.
			Me.BDados.AbrirConexao()

			If Me._acessoPermitido("Consultar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			drConsulta = CreditoCofinsDAL._consultar(Me.BDados, CdPessoaUsuaria, NoAnoApuracao, NoAnoCredito, NoMesApuracao, NoMesCredito)

			' Read advances one row at a time and returns False after the last row, which ends the
			' loop.
			While drConsulta.Read()
				Dim CreditoCofinsBO As New CreditoCofinsBO(Me.BDados)

				With CreditoCofinsBO
					' Every column is read the same way. A database null becomes 0, or False for
					' Ic_Sincronizado, so a null and a stored zero come back alike. CType throws
					' InvalidCastException when a non-null value cannot be converted to the target
					' type.
					If drConsulta("Cd_PessoaUsuaria") Is DBNull.Value = False Then
						.CdPessoaUsuaria = CType(drConsulta("Cd_PessoaUsuaria"), Int32)
					Else
						.CdPessoaUsuaria = 0
					End If
					If drConsulta("Ic_Sincronizado") Is DBNull.Value = False Then
						.IcSincronizado = CType(drConsulta("Ic_Sincronizado"), Boolean)
					Else
						.IcSincronizado = False
					End If
					If drConsulta("No_AnoApuracao") Is DBNull.Value = False Then
						.NoAnoApuracao = CType(drConsulta("No_AnoApuracao"), Int32)
					Else
						.NoAnoApuracao = 0
					End If
					If drConsulta("No_AnoCredito") Is DBNull.Value = False Then
						.NoAnoCredito = CType(drConsulta("No_AnoCredito"), Int32)
					Else
						.NoAnoCredito = 0
					End If
					If drConsulta("No_MesApuracao") Is DBNull.Value = False Then
						.NoMesApuracao = CType(drConsulta("No_MesApuracao"), Int32)
					Else
						.NoMesApuracao = 0
					End If
					If drConsulta("No_MesCredito") Is DBNull.Value = False Then
						.NoMesCredito = CType(drConsulta("No_MesCredito"), Int32)
					Else
						.NoMesCredito = 0
					End If
					If drConsulta("Vl_Credito") Is DBNull.Value = False Then
						.VlCredito = CType(drConsulta("Vl_Credito"), Decimal)
					Else
						.VlCredito = 0
					End If
					If drConsulta("Vl_CreditoDisponivelParaUtilizacao") Is DBNull.Value = False Then
						.VlCreditoDisponivelParaUtilizacao = CType(drConsulta("Vl_CreditoDisponivelParaUtilizacao"), Decimal)
					Else
						.VlCreditoDisponivelParaUtilizacao = 0
					End If
					If drConsulta("Vl_CreditoExtemporaneo") Is DBNull.Value = False Then
						.VlCreditoExtemporaneo = CType(drConsulta("Vl_CreditoExtemporaneo"), Decimal)
					Else
						.VlCreditoExtemporaneo = 0
					End If
					If drConsulta("Vl_CreditoPeriodoFuturo") Is DBNull.Value = False Then
						.VlCreditoPeriodoFuturo = CType(drConsulta("Vl_CreditoPeriodoFuturo"), Decimal)
					Else
						.VlCreditoPeriodoFuturo = 0
					End If
					If drConsulta("Vl_CreditoUtilizadoEmPeriodosAnteriores") Is DBNull.Value = False Then
						.VlCreditoUtilizadoEmPeriodosAnteriores = CType(drConsulta("Vl_CreditoUtilizadoEmPeriodosAnteriores"), Decimal)
					Else
						.VlCreditoUtilizadoEmPeriodosAnteriores = 0
					End If
					If drConsulta("Vl_CreditoUtilizadoNessePeriodo") Is DBNull.Value = False Then
						.VlCreditoUtilizadoNessePeriodo = CType(drConsulta("Vl_CreditoUtilizadoNessePeriodo"), Decimal)
					Else
						.VlCreditoUtilizadoNessePeriodo = 0
					End If
					If drConsulta("No_CheckSum") Is DBNull.Value = False Then
						.NoCheckSum = CType(drConsulta("No_CheckSum"), Int32)
					Else
						.NoCheckSum = 0
					End If
				End With

				' Each row becomes its own object, and objects are added in the order the reader
				' returns the rows.
				CreditoCofinsBOCol.Add(CreditoCofinsBO)
			End While

		Catch ex As Exception
			Throw ex
		Finally
			' Runs on success and on error. The connection is closed first and the reader after
			' it. drConsulta is still Nothing when the failure came before the DAL call, which is
			' why it is checked first.
			Me.BDados.FecharConexao()

			If drConsulta Is Nothing = False Then
				drConsulta.Close()
			End If
		End Try

		Return CreditoCofinsBOCol
	End Function

	''' <summary>
	''' Fetches one record by its five key values and returns Nothing when the DAL yields no row. It
	''' opens and closes the connection itself, like Consultar.
	''' </summary>
	Public Overloads Function Obter(ByRef CdPessoaUsuaria As Int32, ByRef NoAnoApuracao As Int32, ByRef NoAnoCredito As Int32, ByRef NoMesApuracao As Int32, ByRef NoMesCredito As Int32) As CreditoCofinsBO
		' Only the case where all five values are 0 is rejected. For example, CdPessoaUsuaria = 5
		' with the other four at 0 passes this check and goes on to the DAL.
		If CdPessoaUsuaria = 0 _
		And NoAnoApuracao = 0 _
		And NoAnoCredito = 0 _
		And NoMesApuracao = 0 _
		And NoMesCredito = 0 Then
			Throw New Exception("Erro na consulta da CreditoCofins, não foi informado o código para pesquisa")
		End If

		Dim CreditoCofinsBO As CreditoCofinsBO
		Dim CreditoCofinsDAL As ICreditoCofinsDAL = FabricaDeDados.FabricarCreditoCofinsDAL()
		Dim drConsulta As DbDataReader
		CreditoCofinsBO = Nothing

		Try
			Me.BDados.AbrirConexao()

			If Me._acessoPermitido("Consultar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			drConsulta = CreditoCofinsDAL._obter(Me.BDados, CdPessoaUsuaria, NoAnoApuracao, NoAnoCredito, NoMesApuracao, NoMesCredito)

			' Only the first row is read, and any further rows are ignored. When there is no row,
			' CreditoCofinsBO stays Nothing and is returned as is.
			If drConsulta.Read() Then

				CreditoCofinsBO = New CreditoCofinsBO(Me.BDados)

				With CreditoCofinsBO
					If drConsulta("Cd_PessoaUsuaria") Is DBNull.Value = False Then
						.CdPessoaUsuaria = CType(drConsulta("Cd_PessoaUsuaria"), Int32)
					Else
						.CdPessoaUsuaria = 0
					End If
					If drConsulta("Ic_Sincronizado") Is DBNull.Value = False Then
						.IcSincronizado = CType(drConsulta("Ic_Sincronizado"), Boolean)
					Else
						.IcSincronizado = False
					End If
					If drConsulta("No_AnoApuracao") Is DBNull.Value = False Then
						.NoAnoApuracao = CType(drConsulta("No_AnoApuracao"), Int32)
					Else
						.NoAnoApuracao = 0
					End If
					If drConsulta("No_AnoCredito") Is DBNull.Value = False Then
						.NoAnoCredito = CType(drConsulta("No_AnoCredito"), Int32)
					Else
						.NoAnoCredito = 0
					End If
					If drConsulta("No_MesApuracao") Is DBNull.Value = False Then
						.NoMesApuracao = CType(drConsulta("No_MesApuracao"), Int32)
					Else
						.NoMesApuracao = 0
					End If
					If drConsulta("No_MesCredito") Is DBNull.Value = False Then
						.NoMesCredito = CType(drConsulta("No_MesCredito"), Int32)
					Else
						.NoMesCredito = 0
					End If
					If drConsulta("Vl_Credito") Is DBNull.Value = False Then
						.VlCredito = CType(drConsulta("Vl_Credito"), Decimal)
					Else
						.VlCredito = 0
					End If
					If drConsulta("Vl_CreditoDisponivelParaUtilizacao") Is DBNull.Value = False Then
						.VlCreditoDisponivelParaUtilizacao = CType(drConsulta("Vl_CreditoDisponivelParaUtilizacao"), Decimal)
					Else
						.VlCreditoDisponivelParaUtilizacao = 0
					End If
					If drConsulta("Vl_CreditoExtemporaneo") Is DBNull.Value = False Then
						.VlCreditoExtemporaneo = CType(drConsulta("Vl_CreditoExtemporaneo"), Decimal)
					Else
						.VlCreditoExtemporaneo = 0
					End If
					If drConsulta("Vl_CreditoPeriodoFuturo") Is DBNull.Value = False Then
						.VlCreditoPeriodoFuturo = CType(drConsulta("Vl_CreditoPeriodoFuturo"), Decimal)
					Else
						.VlCreditoPeriodoFuturo = 0
					End If
					If drConsulta("Vl_CreditoUtilizadoEmPeriodosAnteriores") Is DBNull.Value = False Then
						.VlCreditoUtilizadoEmPeriodosAnteriores = CType(drConsulta("Vl_CreditoUtilizadoEmPeriodosAnteriores"), Decimal)
					Else
						.VlCreditoUtilizadoEmPeriodosAnteriores = 0
					End If
					If drConsulta("Vl_CreditoUtilizadoNessePeriodo") Is DBNull.Value = False Then
						.VlCreditoUtilizadoNessePeriodo = CType(drConsulta("Vl_CreditoUtilizadoNessePeriodo"), Decimal)
					Else
						.VlCreditoUtilizadoNessePeriodo = 0
					End If
					If drConsulta("No_CheckSum") Is DBNull.Value = False Then
						.NoCheckSum = CType(drConsulta("No_CheckSum"), Int32)
					Else
						.NoCheckSum = 0
					End If
				End With

			End If

		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()

			If drConsulta Is Nothing = False Then
				drConsulta.Close()
			End If
		End Try

		Return CreditoCofinsBO
	End Function

	''' <summary>
	''' Same row mapping as Consultar, but it neither opens nor closes the connection. The caller
	''' must already have BDados open, and the connection stays open on return, so several calls can
	''' share it or run inside the caller's transaction. Only the reader is closed in Finally.
	''' </summary>
	Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Int32 = 0 _
	, Optional ByVal NoAnoApuracao As Int32 = 0 _
	, Optional ByVal NoAnoCredito As Int32 = 0 _
	, Optional ByVal NoMesApuracao As Int32 = 0 _
	, Optional ByVal NoMesCredito As Int32 = 0 _
	) As System.Collections.Generic.List(Of CreditoCofinsBO)
		Dim CreditoCofinsDAL As BriviLio.Valor.ICreditoCofinsDAL = FabricaDeDados.FabricarCreditoCofinsDAL()
		Dim drConsulta As DbDataReader = Nothing
		Dim CreditoCofinsBOCol As New Generic.List(Of BriviLio.Valor.CreditoCofinsBO)

		Try
			If Me._acessoPermitido("Consultar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			drConsulta = CreditoCofinsDAL._consultar(Me.BDados, CdPessoaUsuaria, NoAnoApuracao, NoAnoCredito, NoMesApuracao, NoMesCredito)

			While drConsulta.Read()
				Dim CreditoCofinsBO As New CreditoCofinsBO(Me.BDados)

				With CreditoCofinsBO
					If drConsulta("Cd_PessoaUsuaria") Is DBNull.Value = False Then
						.CdPessoaUsuaria = CType(drConsulta("Cd_PessoaUsuaria"), Int32)
					Else
						.CdPessoaUsuaria = 0
					End If
					If drConsulta("Ic_Sincronizado") Is DBNull.Value = False Then
						.IcSincronizado = CType(drConsulta("Ic_Sincronizado"), Boolean)
					Else
						.IcSincronizado = False
					End If
					If drConsulta("No_AnoApuracao") Is DBNull.Value = False Then
						.NoAnoApuracao = CType(drConsulta("No_AnoApuracao"), Int32)
					Else
						.NoAnoApuracao = 0
					End If
					If drConsulta("No_AnoCredito") Is DBNull.Value = False Then
						.NoAnoCredito = CType(drConsulta("No_AnoCredito"), Int32)
					Else
						.NoAnoCredito = 0
					End If
					If drConsulta("No_MesApuracao") Is DBNull.Value = False Then
						.NoMesApuracao = CType(drConsulta("No_MesApuracao"), Int32)
					Else
						.NoMesApuracao = 0
					End If
					If drConsulta("No_MesCredito") Is DBNull.Value = False Then
						.NoMesCredito = CType(drConsulta("No_MesCredito"), Int32)
					Else
						.NoMesCredito = 0
					End If
					If drConsulta("Vl_Credito") Is DBNull.Value = False Then
						.VlCredito = CType(drConsulta("Vl_Credito"), Decimal)
					Else
						.VlCredito = 0
					End If
					If drConsulta("Vl_CreditoDisponivelParaUtilizacao") Is DBNull.Value = False Then
						.VlCreditoDisponivelParaUtilizacao = CType(drConsulta("Vl_CreditoDisponivelParaUtilizacao"), Decimal)
					Else
						.VlCreditoDisponivelParaUtilizacao = 0
					End If
					If drConsulta("Vl_CreditoExtemporaneo") Is DBNull.Value = False Then
						.VlCreditoExtemporaneo = CType(drConsulta("Vl_CreditoExtemporaneo"), Decimal)
					Else
						.VlCreditoExtemporaneo = 0
					End If
					If drConsulta("Vl_CreditoPeriodoFuturo") Is DBNull.Value = False Then
						.VlCreditoPeriodoFuturo = CType(drConsulta("Vl_CreditoPeriodoFuturo"), Decimal)
					Else
						.VlCreditoPeriodoFuturo = 0
					End If
					If drConsulta("Vl_CreditoUtilizadoEmPeriodosAnteriores") Is DBNull.Value = False Then
						.VlCreditoUtilizadoEmPeriodosAnteriores = CType(drConsulta("Vl_CreditoUtilizadoEmPeriodosAnteriores"), Decimal)
					Else
						.VlCreditoUtilizadoEmPeriodosAnteriores = 0
					End If
					If drConsulta("Vl_CreditoUtilizadoNessePeriodo") Is DBNull.Value = False Then
						.VlCreditoUtilizadoNessePeriodo = CType(drConsulta("Vl_CreditoUtilizadoNessePeriodo"), Decimal)
					Else
						.VlCreditoUtilizadoNessePeriodo = 0
					End If
					If drConsulta("No_CheckSum") Is DBNull.Value = False Then
						.NoCheckSum = CType(drConsulta("No_CheckSum"), Int32)
					Else
						.NoCheckSum = 0
					End If
				End With

				CreditoCofinsBOCol.Add(CreditoCofinsBO)
			End While

		Catch ex As Exception
			Throw ex
		Finally
			If drConsulta Is Nothing = False Then
				drConsulta.Close()
			End If
		End Try

		Return CreditoCofinsBOCol
	End Function

	''' <summary>
	''' Same as Obter, including the all-zero guard and the single-row read, for callers inside the
	''' assembly that already hold BDados open. The connection state is left untouched.
	''' </summary>
	Friend Function _obter(ByRef CdPessoaUsuaria As Int32, ByRef NoAnoApuracao As Int32, ByRef NoAnoCredito As Int32, ByRef NoMesApuracao As Int32, ByRef NoMesCredito As Int32) As CreditoCofinsBO
		If CdPessoaUsuaria = 0 _
		And NoAnoApuracao = 0 _
		And NoAnoCredito = 0 _
		And NoMesApuracao = 0 _
		And NoMesCredito = 0 Then
			Throw New Exception("Erro na consulta da CreditoCofins, não foi informado o código para pesquisa")
		End If

		Dim CreditoCofinsBO As CreditoCofinsBO
		Dim CreditoCofinsDAL As ICreditoCofinsDAL = FabricaDeDados.FabricarCreditoCofinsDAL()
		Dim drConsulta As DbDataReader
		CreditoCofinsBO = Nothing

		Try
			If Me._acessoPermitido("Consultar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			drConsulta = CreditoCofinsDAL._obter(Me.BDados, CdPessoaUsuaria, NoAnoApuracao, NoAnoCredito, NoMesApuracao, NoMesCredito)

			If drConsulta.Read() Then

				CreditoCofinsBO = New CreditoCofinsBO(Me.BDados)

				With CreditoCofinsBO
					If drConsulta("Cd_PessoaUsuaria") Is DBNull.Value = False Then
						.CdPessoaUsuaria = CType(drConsulta("Cd_PessoaUsuaria"), Int32)
					Else
						.CdPessoaUsuaria = 0
					End If
					If drConsulta("Ic_Sincronizado") Is DBNull.Value = False Then
						.IcSincronizado = CType(drConsulta("Ic_Sincronizado"), Boolean)
					Else
						.IcSincronizado = False
					End If
					If drConsulta("No_AnoApuracao") Is DBNull.Value = False Then
						.NoAnoApuracao = CType(drConsulta("No_AnoApuracao"), Int32)
					Else
						.NoAnoApuracao = 0
					End If
					If drConsulta("No_AnoCredito") Is DBNull.Value = False Then
						.NoAnoCredito = CType(drConsulta("No_AnoCredito"), Int32)
					Else
						.NoAnoCredito = 0
					End If
					If drConsulta("No_MesApuracao") Is DBNull.Value = False Then
						.NoMesApuracao = CType(drConsulta("No_MesApuracao"), Int32)
					Else
						.NoMesApuracao = 0
					End If
					If drConsulta("No_MesCredito") Is DBNull.Value = False Then
						.NoMesCredito = CType(drConsulta("No_MesCredito"), Int32)
					Else
						.NoMesCredito = 0
					End If
					If drConsulta("Vl_Credito") Is DBNull.Value = False Then
						.VlCredito = CType(drConsulta("Vl_Credito"), Decimal)
					Else
						.VlCredito = 0
					End If
					If drConsulta("Vl_CreditoDisponivelParaUtilizacao") Is DBNull.Value = False Then
						.VlCreditoDisponivelParaUtilizacao = CType(drConsulta("Vl_CreditoDisponivelParaUtilizacao"), Decimal)
					Else
						.VlCreditoDisponivelParaUtilizacao = 0
					End If
					If drConsulta("Vl_CreditoExtemporaneo") Is DBNull.Value = False Then
						.VlCreditoExtemporaneo = CType(drConsulta("Vl_CreditoExtemporaneo"), Decimal)
					Else
						.VlCreditoExtemporaneo = 0
					End If
					If drConsulta("Vl_CreditoPeriodoFuturo") Is DBNull.Value = False Then
						.VlCreditoPeriodoFuturo = CType(drConsulta("Vl_CreditoPeriodoFuturo"), Decimal)
					Else
						.VlCreditoPeriodoFuturo = 0
					End If
					If drConsulta("Vl_CreditoUtilizadoEmPeriodosAnteriores") Is DBNull.Value = False Then
						.VlCreditoUtilizadoEmPeriodosAnteriores = CType(drConsulta("Vl_CreditoUtilizadoEmPeriodosAnteriores"), Decimal)
					Else
						.VlCreditoUtilizadoEmPeriodosAnteriores = 0
					End If
					If drConsulta("Vl_CreditoUtilizadoNessePeriodo") Is DBNull.Value = False Then
						.VlCreditoUtilizadoNessePeriodo = CType(drConsulta("Vl_CreditoUtilizadoNessePeriodo"), Decimal)
					Else
						.VlCreditoUtilizadoNessePeriodo = 0
					End If
					If drConsulta("No_CheckSum") Is DBNull.Value = False Then
						.NoCheckSum = CType(drConsulta("No_CheckSum"), Int32)
					Else
						.NoCheckSum = 0
					End If
				End With

			End If

		Catch ex As Exception
			Throw ex
		Finally
			If drConsulta Is Nothing = False Then
				drConsulta.Close()
			End If
		End Try

		Return CreditoCofinsBO
	End Function

	''' <summary>
	''' Saves, as one unit, every object in the list that is flagged FoiAtualizado. Objects without
	''' the flag are skipped and cause no database work.
	''' </summary>
	Public Sub Salvar(ByRef CreditoCofinsBO As System.Collections.Generic.List(Of CreditoCofinsBO))

		Try
			Me.BDados.AbrirConexao()

			If Me._acessoPermitido("Alterar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			End If

			' Closed after the access check so that the next open happens inside the
			' TransactionScope. A connection opened inside the scope can enlist in its
			' transaction; one opened before the scope would not.
			Me.BDados.FecharConexao()

			' RequiresNew starts an independent transaction even when the caller already has one.
			' These saves therefore commit or roll back on their own, not together with the
			' caller's work.
			Using TransacaoEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)
				Me.BDados.AbrirConexao()

				For Each obj In CreditoCofinsBO
					If obj.FoiAtualizado Then
						' Rebinds the object to this object's BancoDeDados, so that _salvar works
						' over the connection opened inside the scope.
						obj.DefinirBDados(Me.BDados)
						obj._salvar()
					End If
				Next

				' Complete is reached only after every save has succeeded. If any _salvar throws,
				' the scope is disposed without Complete and the transaction rolls back.
				TransacaoEscopo.Complete()
			End Using

		Catch ex As Exception
			Throw ex
		Finally
			' Closes whichever connection is open: the one reopened inside the scope, or the one
			' from the access check if that check threw. It runs after the scope has already been
			' disposed.
			Me.BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Single-object form. The object is saved whether or not FoiAtualizado is set, unlike the list
	''' overload, and it still gets its own RequiresNew transaction.
	''' </summary>
	Public Sub Salvar(ByRef CreditoCofinsBO As CreditoCofinsBO)
		Try
			Me.BDados.AbrirConexao()

			If Me._acessoPermitido("Alterar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			End If

			Me.BDados.FecharConexao()

			Using TransacaoEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)

				Me.BDados.AbrirConexao()
				CreditoCofinsBO.DefinirBDados(Me.BDados)
				CreditoCofinsBO._salvar()

				TransacaoEscopo.Complete()
			End Using

		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Checks "Incluir" access and returns an empty CreditoCofinsBO bound to BDados; nothing is
	''' written. Finally closes the connection before the caller receives the object, so later work
	''' with the object relies on whoever opens BDados next.
	''' </summary>
	Public Function Novo() As CreditoCofinsBO
		Try
			Me.BDados.AbrirConexao()

			If Me._acessoPermitido("Incluir") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			End If

			Return New BriviLio.Valor.CreditoCofinsBO(Me.BDados)

		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Function

	''' <summary>
	''' Inserts one object and returns the Integer that _incluir gives back. Unlike Salvar and
	''' Excluir, it opens no TransactionScope, so the insert runs on the plain connection opened
	''' here.
	''' </summary>
	Public Function Incluir(ByRef CreditoCofins As CreditoCofinsBO) As Integer
		Try
			Me.BDados.AbrirConexao()

			If Me._acessoPermitido("Incluir") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
			End If

			CreditoCofins.DefinirBDados(Me.BDados)
			Return CreditoCofins._incluir

		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Function

	''' <summary>
	''' Updates one object through _alterar, also without a TransactionScope. It performs the same
	''' "Alterar" check that Salvar uses.
	''' </summary>
	Public Sub Alterar(ByRef CreditoCofins As CreditoCofinsBO)
		Try
			Me.BDados.AbrirConexao()

			If Me._acessoPermitido("Alterar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			End If

			CreditoCofins.DefinirBDados(Me.BDados)
			CreditoCofins._alterar()

		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Deletes every object in the list inside one RequiresNew scope, with no FoiAtualizado filter.
	''' If one _excluir throws, none of the deletions commit.
	''' </summary>
	Public Sub Excluir(ByRef CreditoCofinsBO As System.Collections.Generic.List(Of CreditoCofinsBO), Optional IcSincronizando As Boolean = False)

		Try
			Me.BDados.AbrirConexao()

			If Me._acessoPermitido("Excluir") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			End If

			' Closed for the same reason as in Salvar: the delete connection has to be opened
			' inside the scope so it can enlist in the transaction.
			Me.BDados.FecharConexao()

			Using TransacaoEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)
				Me.BDados.AbrirConexao()

				' An empty list completes the scope without running any delete.
				For Each obj In CreditoCofinsBO
					obj.DefinirBDados(Me.BDados)
					obj._excluir()
				Next

				TransacaoEscopo.Complete()
			End Using

		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Single-object delete, using the same close-and-reopen pattern around its own RequiresNew
	''' scope.
	''' </summary>
	Public Sub Excluir(ByRef CreditoCofinsBO As CreditoCofinsBO, Optional IcSincronizando As Boolean = False)

		Try
			Me.BDados.AbrirConexao()

			If Me._acessoPermitido("Excluir") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			End If

			Me.BDados.FecharConexao()

			Using TransacaoEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)
				Me.BDados.AbrirConexao()

				CreditoCofinsBO.DefinirBDados(Me.BDados)
				CreditoCofinsBO._excluir()

				TransacaoEscopo.Complete()
			End Using

		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Maps an operation name to a permission. The five names handled here (Consultar, Incluir,
	''' Alterar, Excluir and Imprimir) each return True. Any other name throws ErroGenericoException
	''' instead of returning False.
	''' </summary>
	Private Function _acessoPermitido(dsMetodo As String) As Boolean
		Dim acessoPermitido As Boolean = False
		' The user is looked up from usuarioVO through Contexto._obterUsuario, using BDados,
		' before the operation name is examined. This is why every public caller opens the
		' connection first.
		Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

		Select Case dsMetodo
			Case "Consultar"
				acessoPermitido = True
			Case "Incluir"
				acessoPermitido = True
			Case "Alterar"
				acessoPermitido = True
			Case "Excluir"
				acessoPermitido = True
			Case "Imprimir"
				acessoPermitido = True
			Case Else
				' An unknown name such as "Imprimir2" ends here with an exception. A misspelled
				' name at a call site therefore shows up as an error, never as a quiet denial.
				Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
		End Select

		Return acessoPermitido
	End Function

End Class
