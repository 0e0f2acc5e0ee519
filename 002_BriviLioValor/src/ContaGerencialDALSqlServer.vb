' Runs the SQL Server side of management-account persistence. Each method builds a SqlCommand on
' the connection held by BancoDeDados, with SQL text from ContaGerencialDALSQL, then binds
' parameters and executes it, returning a data reader, a scalar or nothing. Query methods bind a
' filter only when its argument differs from a sentinel (0, empty string, -1 or an unset Date).
' Insert and update first get a command with every parameter predeclared by a private builder,
' then assign each value. Every method turns a SqlException into an ExecuteSqlException carrying
' the merged SQL and parameter values.
#Region " Imports "
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor
Imports BriviLio.Valor.Comum.Entidades
Imports System.Data.SqlClient

#End Region

''' <summary>
''' Implements IContaGerencialDAL with private members only, so callers reach them through the
''' interface. The class has no fields; all state, including the open connection, arrives through
''' the BancoDeDados argument of each call.
''' </summary>
Public Class ContaGerencialDALSqlServer
    Implements IContaGerencialDAL

#Region " Consultar "

#Region " Consultar"
    ''' <summary>
    ''' Returns an open reader over the accounts matching the given filters. Each optional argument
    ''' left at its default adds no parameter. _consultarSQLSelect receives the same values, so the
    ''' placeholders in its text have to match exactly the set bound here. The caller must read and
    ''' close the reader; while it is open, other commands on the same connection fail unless
    ''' multiple active result sets are enabled.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdContaGerencial As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NmContaGerencial As String = "", Optional ByVal NoNivel As Integer = 0, Optional ByVal IcFolha As Integer = -1) As Common.DbDataReader Implements IContaGerencialDAL._consultar
		Dim SQL As String = ContaGerencialDALSQL._consultarSQLSelect(CdContaGerencial, CdPessoaUsuaria, NmContaGerencial, NoNivel, IcFolha)

		' The connection inside BancoDeDados must be a SqlConnection, or CType throws
		' InvalidCastException before anything runs.
		Dim cmd As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))
				
			If CdContaGerencial <> 0 Then
				With cmd
					.Parameters.Add("@CdContaGerencial", SqlDbType.Int)
					.Parameters("@CdContaGerencial").Value = CdContaGerencial
				End With
			End If
			
			If CdPessoaUsuaria <> 0 Then
				With cmd
					.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
					.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
				End With
			End If
			
			' Both Nothing and "" mean no name filter, because VB string comparison treats Nothing
			' as empty. The VarChar parameter has no declared size, so it takes its size from the
			' value.
			If NmContaGerencial <> String.Empty Then
				With cmd
					.Parameters.Add("@NmContaGerencial", SqlDbType.VarChar)
					.Parameters("@NmContaGerencial").Value = NmContaGerencial
				End With
			End If
			
			If NoNivel <> 0 Then
				With cmd
					.Parameters.Add("@NoNivel", SqlDbType.Int)
					.Parameters("@NoNivel").Value = NoNivel
				End With
			End If
			
			' -1 is the no-filter value because 0 and 1 are both meaningful for a bit column. For
			' example, IcFolha = 0 binds @IcFolha as false, while -1 leaves the parameter out
			' entirely.
			If IcFolha <> -1 Then
				With cmd
					.Parameters.Add("@IcFolha", SqlDbType.Bit)
					.Parameters("@IcFolha").Value = IcFolha
				End With
			End If

		' A SqlException is rewrapped with the command text and parameter values merged into the
		' message, keeping the original as inner exception. Any other exception is rethrown from
		' here. Every other method in the class uses this same pattern.
		Try
			Return cmd.ExecuteReader()
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
		Catch exGeneric As Exception
			Throw exGeneric
		End Try
	End Function
	
	''' <summary>
	''' Fetches one account by code and owning user. Both arguments are ByRef but only read. A zero
	''' code or user leaves its placeholder unbound, following the same rule as _consultar.
	''' </summary>
	Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdContaGerencial As Integer, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader Implements IContaGerencialDAL._obter
        Dim SQL As String = ContaGerencialDALSQL._obterSQLSelect(CdContaGerencial, CdPessoaUsuaria)


        Dim cmd As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))
		
        If CdContaGerencial <> 0 Then
            With cmd
                .Parameters.Add("@CdContaGerencial", SqlDbType.Int)
                .Parameters("@CdContaGerencial").Value = CdContaGerencial
            End With
        End If


        If CdPessoaUsuaria <> 0 Then
			With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

		Try
			Return cmd.ExecuteReader()
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
		Catch exGeneric As Exception
			Throw exGeneric
		End Try
	End Function
	Private Function _consultarContasTreeView(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInIcial As Date, ByVal DtInFinal As Date) As Common.DbDataReader Implements IContaGerencialDAL._consultarContasTreeView
		Dim SQL As String = ContaGerencialDALSQL._contasTreeViewSQLSelect(CdPessoaUsuaria, DtInIcial, DtInFinal)

		Dim cmd As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))

		If CdPessoaUsuaria <> 0 Then
			With cmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If


		If DtInIcial <> Nothing Then
			With cmd
				' SqlDbType.Date sends only the calendar day, so any time portion of the argument
				' plays no part in the query.
				.Parameters.Add("@DtInIcial", SqlDbType.Date)
				.Parameters("@DtInIcial").Value = DtInIcial
			End With
		End If

		If DtInFinal <> Nothing Then
			With cmd
				.Parameters.Add("@DtInFinal", SqlDbType.Date)
				.Parameters("@DtInFinal").Value = DtInFinal
			End With
		End If
		Try
			Return cmd.ExecuteReader()
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
		Catch exGeneric As Exception
			Throw exGeneric
		End Try
	End Function
	Private Function _consultarContas(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInIcial As Date, ByVal DtInFinal As Date, ByVal DsNivel As String, ByVal CdNivel1 As Integer, ByVal CdNivel2 As Integer, ByVal CdNivel3 As Integer) As Common.DbDataReader Implements IContaGerencialDAL._consultarContas
		Dim SQL As String = ContaGerencialDALSQL._contasSQLSelect(CdPessoaUsuaria, DtInIcial, DtInFinal, DsNivel, CdNivel1, CdNivel2, CdNivel3)

		Dim cmd As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))

		If CdPessoaUsuaria <> 0 Then
			With cmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If


		If DtInIcial <> Nothing Then
			With cmd
				.Parameters.Add("@DtInIcial", SqlDbType.Date)
				.Parameters("@DtInIcial").Value = DtInIcial
			End With
		End If

		If DtInFinal <> Nothing Then
			With cmd
				.Parameters.Add("@DtInFinal", SqlDbType.Date)
				.Parameters("@DtInFinal").Value = DtInFinal
			End With
		End If

		If CdNivel1 <> 0 Then
			With cmd
				.Parameters.Add("@CdNivel1", SqlDbType.Int)
				.Parameters("@CdNivel1").Value = CdNivel1
			End With
		End If


		If CdNivel2 <> 0 Then
			With cmd
				.Parameters.Add("@CdNivel2", SqlDbType.Int)
				.Parameters("@CdNivel2").Value = CdNivel2
			End With
		End If


		If CdNivel3 <> 0 Then
			With cmd
				.Parameters.Add("@CdNivel3", SqlDbType.Int)
				.Parameters("@CdNivel3").Value = CdNivel3
			End With
		End If
		Try
			Return cmd.ExecuteReader()
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
		Catch exGeneric As Exception
			Throw exGeneric
		End Try
	End Function
	''' <summary>
	''' VlValor is bound only when nonzero, so an amount of exactly 0 cannot act as a filter.
	''' DsDescricao is bound only when non-empty. The Decimal parameter declares no precision or
	''' scale, so SqlClient infers them from the value sent.
	''' </summary>
	Private Function _consultarContasTotalizadas(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInIcial As Date, ByVal DtInFinal As Date, ByVal VlValor As Decimal, ByVal DsDescricao As String) As Common.DbDataReader Implements IContaGerencialDAL._consultarContasTotalizadas
		Dim SQL As String = ContaGerencialDALSQL._contasTotalizadasSQLSelect(CdPessoaUsuaria, DtInIcial, DtInFinal, VlValor, DsDescricao)

		Dim cmd As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))

		If CdPessoaUsuaria <> 0 Then
			With cmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If


		If DtInIcial <> Nothing Then
			With cmd
				.Parameters.Add("@DtInIcial", SqlDbType.Date)
				.Parameters("@DtInIcial").Value = DtInIcial
			End With
		End If

		If DtInFinal <> Nothing Then
			With cmd
				.Parameters.Add("@DtInFinal", SqlDbType.Date)
				.Parameters("@DtInFinal").Value = DtInFinal
			End With
		End If

		If VlValor <> 0 Then
			With cmd
				.Parameters.Add("@VlValor", SqlDbType.Decimal)
				.Parameters("@VlValor").Value = VlValor
			End With
		End If

		If DsDescricao <> String.Empty Then
			With cmd
				.Parameters.Add("@DsDescricao", SqlDbType.VarChar)
				.Parameters("@DsDescricao").Value = DsDescricao
			End With
		End If
		Try
			Return cmd.ExecuteReader()
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
		Catch exGeneric As Exception
			Throw exGeneric
		End Try
	End Function
	''' <summary>
	''' Uses the same user and date binding rules as _consultarContasTreeView, with SQL from
	''' _receitaDespesaTreeViewSQLSelect.
	''' </summary>
	Private Function _consultarReceitaDespesaTreeView(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInIcial As Date, ByVal DtInFinal As Date) As Common.DbDataReader Implements IContaGerencialDAL._consultarReceitaDespesaTreeView
		Dim SQL As String = ContaGerencialDALSQL._receitaDespesaTreeViewSQLSelect(CdPessoaUsuaria, DtInIcial, DtInFinal)

		Dim cmd As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))

		If CdPessoaUsuaria <> 0 Then
			With cmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If


		If DtInIcial <> Nothing Then
			With cmd
				.Parameters.Add("@DtInIcial", SqlDbType.Date)
				.Parameters("@DtInIcial").Value = DtInIcial
			End With
		End If

		If DtInFinal <> Nothing Then
			With cmd
				.Parameters.Add("@DtInFinal", SqlDbType.Date)
				.Parameters("@DtInFinal").Value = DtInFinal
			End With
		End If

		Try
			Return cmd.ExecuteReader()
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
		Catch exGeneric As Exception
			Throw exGeneric
		End Try
	End Function
	''' <summary>
	''' Level-filtered query built from _receitaDespesaSQLSelect. As in _consultarContas, DsNivel
	''' reaches only the SQL text, and each level code is bound only when nonzero.
	''' </summary>
	Private Function _consultarReceitaDespesa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInIcial As Date, ByVal DtInFinal As Date, ByVal DsNivel As String, ByVal CdNivel1 As Integer, ByVal CdNivel2 As Integer, ByVal CdNivel3 As Integer) As Common.DbDataReader Implements IContaGerencialDAL._consultarReceitaDespesa
		Dim SQL As String = ContaGerencialDALSQL._receitaDespesaSQLSelect(CdPessoaUsuaria, DtInIcial, DtInFinal, DsNivel, CdNivel1, CdNivel2, CdNivel3)

		Dim cmd As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))

		If CdPessoaUsuaria <> 0 Then
			With cmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If


		If DtInIcial <> Nothing Then
			With cmd
				.Parameters.Add("@DtInIcial", SqlDbType.Date)
				.Parameters("@DtInIcial").Value = DtInIcial
			End With
		End If

		If DtInFinal <> Nothing Then
			With cmd
				.Parameters.Add("@DtInFinal", SqlDbType.Date)
				.Parameters("@DtInFinal").Value = DtInFinal
			End With
		End If

		If CdNivel1 <> 0 Then
			With cmd
				.Parameters.Add("@CdNivel1", SqlDbType.Int)
				.Parameters("@CdNivel1").Value = CdNivel1
			End With
		End If


		If CdNivel2 <> 0 Then
			With cmd
				.Parameters.Add("@CdNivel2", SqlDbType.Int)
				.Parameters("@CdNivel2").Value = CdNivel2
			End With
		End If


		If CdNivel3 <> 0 Then
			With cmd
				.Parameters.Add("@CdNivel3", SqlDbType.Int)
				.Parameters("@CdNivel3").Value = CdNivel3
			End With
		End If
		Try
			Return cmd.ExecuteReader()
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
		Catch exGeneric As Exception
			Throw exGeneric
		End Try
	End Function
	''' <summary>
	''' Uses the same binding rules as _consultarContasTotalizadas, with SQL from
	''' _receitaDespesaTotalizadasSQLSelect. A zero amount and an empty description are both treated
	''' as absent filters.
	''' </summary>
	Private Function _consultarReceitaDespesaTotalizadas(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInIcial As Date, ByVal DtInFinal As Date, ByVal VlValor As Decimal, ByVal DsDescricao As String) As Common.DbDataReader Implements IContaGerencialDAL._consultarReceitaDespesaTotalizadas
		Dim SQL As String = ContaGerencialDALSQL._receitaDespesaTotalizadasSQLSelect(CdPessoaUsuaria, DtInIcial, DtInFinal, VlValor, DsDescricao)

		Dim cmd As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))

		If CdPessoaUsuaria <> 0 Then
			With cmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		If DtInIcial <> Nothing Then
			With cmd
				.Parameters.Add("@DtInIcial", SqlDbType.Date)
				.Parameters("@DtInIcial").Value = DtInIcial
			End With
		End If

		If DtInFinal <> Nothing Then
			With cmd
				.Parameters.Add("@DtInFinal", SqlDbType.Date)
				.Parameters("@DtInFinal").Value = DtInFinal
			End With
		End If

		If VlValor <> 0 Then
			With cmd
				.Parameters.Add("@VlValor", SqlDbType.Decimal)
				.Parameters("@VlValor").Value = VlValor
			End With
		End If

		If DsDescricao <> String.Empty Then
			With cmd
				.Parameters.Add("@DsDescricao", SqlDbType.VarChar)
				.Parameters("@DsDescricao").Value = DsDescricao
			End With
		End If
		Try
			Return cmd.ExecuteReader()
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
		Catch exGeneric As Exception
			Throw exGeneric
		End Try
	End Function
#End Region

#End Region

#Region " Manter "

	''' <summary>
	''' Inserts the account held in ContaGerencialBO, using the command from
	''' _consultarComandoIncluir, where all fourteen parameters are declared without values. Each of
	''' the fourteen receives a value below. SqlClient reports a referenced parameter whose value
	''' was never set as not supplied.
	''' </summary>
	Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ContaGerencialBO As ContaGerencialBO) Implements IContaGerencialDAL._incluir
		Dim cmd As Common.DbCommand = Me._consultarComandoIncluir(BDados.Conexao)

		With ContaGerencialBO

			' Integer keys use 0 (CInt(Nothing)) as the absent marker. For example, CdContaDRE = 0
			' is stored as NULL, while 12 is stored as 12. The same rule applies to the account,
			' liquidity-position, expense and user codes.
			If (.CdContaDRE <> CInt(Nothing)) Then
				cmd.Parameters("@Cd_ContaDRE").Value = .CdContaDRE
			Else
				cmd.Parameters("@Cd_ContaDRE").Value = DBNull.Value
			End If

			If (.CdContaGerencial <> CInt(Nothing)) Then
				cmd.Parameters("@Cd_ContaGerencial").Value = .CdContaGerencial
			Else
				cmd.Parameters("@Cd_ContaGerencial").Value = DBNull.Value
			End If

			If (.CdContaPosicaoLiquidez <> CInt(Nothing)) Then
				cmd.Parameters("@Cd_ContaPosicaoLiquidez").Value = .CdContaPosicaoLiquidez
			Else
				cmd.Parameters("@Cd_ContaPosicaoLiquidez").Value = DBNull.Value
			End If

			If (.CdDespesa <> CInt(Nothing)) Then
				cmd.Parameters("@Cd_Despesa").Value = .CdDespesa
			Else
				cmd.Parameters("@Cd_Despesa").Value = DBNull.Value
			End If

			' These properties are tested with IsDBNull rather than against 0. A property becomes
			' NULL only when it holds DBNull.Value; a zero is sent as 0.
			If Not IsDBNull(.CdLancDespesa) Then
				cmd.Parameters("@Cd_LancDespesa").Value = .CdLancDespesa
			Else
				cmd.Parameters("@Cd_LancDespesa").Value = DBNull.Value
			End If

			If Not IsDBNull(.CdNivel1) Then
				cmd.Parameters("@Cd_Nivel1").Value = .CdNivel1
			Else
				cmd.Parameters("@Cd_Nivel1").Value = DBNull.Value
			End If

			If Not IsDBNull(.CdNivel2) Then
				cmd.Parameters("@Cd_Nivel2").Value = .CdNivel2
			Else
				cmd.Parameters("@Cd_Nivel2").Value = DBNull.Value
			End If

			If Not IsDBNull(.CdNivel3) Then
				cmd.Parameters("@Cd_Nivel3").Value = .CdNivel3
			Else
				cmd.Parameters("@Cd_Nivel3").Value = DBNull.Value
			End If

			If Not IsDBNull(.CdNivel4) Then
				cmd.Parameters("@Cd_Nivel4").Value = .CdNivel4
			Else
				cmd.Parameters("@Cd_Nivel4").Value = DBNull.Value
			End If

			If Not IsDBNull(.CdNivel5) Then
				cmd.Parameters("@Cd_Nivel5").Value = .CdNivel5
			Else
				cmd.Parameters("@Cd_Nivel5").Value = DBNull.Value
			End If

			If (.CdPessoaUsuaria <> CInt(Nothing)) Then
				cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				cmd.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
			End If

			If Not IsDBNull(.IcFolha) Then
				cmd.Parameters("@Ic_Folha").Value = .IcFolha
			Else
				cmd.Parameters("@Ic_Folha").Value = DBNull.Value
			End If

			If Not IsDBNull(.IcSincronizado) Then
				cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				cmd.Parameters("@Ic_Sincronizado").Value = DBNull.Value
			End If

			' Only a Nothing name becomes NULL; an empty string is stored as an empty string.
			If (.NmContaGerencial IsNot Nothing) Then
				cmd.Parameters("@Nm_ContaGerencial").Value = .NmContaGerencial
			Else
				cmd.Parameters("@Nm_ContaGerencial").Value = DBNull.Value
			End If
		End With

	   ' The affected-row count from ExecuteNonQuery is discarded, so a statement that changes no
	   ' rows still completes without error.
	   Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch exGeneric As Exception
            Throw exGeneric
        End Try
	End Sub

	''' <summary>
	''' Updates the account using the same value mapping as _incluir, on the command from
	''' _consultarComandoAtualizar. Key fields of 0 are sent as NULL, like any other integer field.
	''' The affected-row count is ignored, so an update that matches no row raises no error.
	''' </summary>
	Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ContaGerencialBO As ContaGerencialBO) Implements IContaGerencialDAL._alterar
		Dim cmd As Common.DbCommand = Me._consultarComandoAtualizar(BDados.Conexao)

		With ContaGerencialBO

			If (.CdContaDRE <> CInt(Nothing)) Then
				cmd.Parameters("@Cd_ContaDRE").Value = .CdContaDRE
			Else
				cmd.Parameters("@Cd_ContaDRE").Value = DBNull.Value
			End If

			If (.CdContaGerencial <> CInt(Nothing)) Then
				cmd.Parameters("@Cd_ContaGerencial").Value = .CdContaGerencial
			Else
				cmd.Parameters("@Cd_ContaGerencial").Value = DBNull.Value
			End If

			If (.CdContaPosicaoLiquidez <> CInt(Nothing)) Then
				cmd.Parameters("@Cd_ContaPosicaoLiquidez").Value = .CdContaPosicaoLiquidez
			Else
				cmd.Parameters("@Cd_ContaPosicaoLiquidez").Value = DBNull.Value
			End If

			If (.CdDespesa <> CInt(Nothing)) Then
				cmd.Parameters("@Cd_Despesa").Value = .CdDespesa
			Else
				cmd.Parameters("@Cd_Despesa").Value = DBNull.Value
			End If

			If Not IsDBNull(.CdLancDespesa) Then
				cmd.Parameters("@Cd_LancDespesa").Value = .CdLancDespesa
			Else
				cmd.Parameters("@Cd_LancDespesa").Value = DBNull.Value
			End If

			If Not IsDBNull(.CdNivel1) Then
				cmd.Parameters("@Cd_Nivel1").Value = .CdNivel1
			Else
				cmd.Parameters("@Cd_Nivel1").Value = DBNull.Value
			End If

			If Not IsDBNull(.CdNivel2) Then
				cmd.Parameters("@Cd_Nivel2").Value = .CdNivel2
			Else
				cmd.Parameters("@Cd_Nivel2").Value = DBNull.Value
			End If

			If Not IsDBNull(.CdNivel3) Then
				cmd.Parameters("@Cd_Nivel3").Value = .CdNivel3
			Else
				cmd.Parameters("@Cd_Nivel3").Value = DBNull.Value
			End If

			If Not IsDBNull(.CdNivel4) Then
				cmd.Parameters("@Cd_Nivel4").Value = .CdNivel4
			Else
				cmd.Parameters("@Cd_Nivel4").Value = DBNull.Value
			End If

			If Not IsDBNull(.CdNivel5) Then
				cmd.Parameters("@Cd_Nivel5").Value = .CdNivel5
			Else
				cmd.Parameters("@Cd_Nivel5").Value = DBNull.Value
			End If

			If (.CdPessoaUsuaria <> CInt(Nothing)) Then
				cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				cmd.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
			End If

			If Not IsDBNull(.IcFolha) Then
				cmd.Parameters("@Ic_Folha").Value = .IcFolha
			Else
				cmd.Parameters("@Ic_Folha").Value = DBNull.Value
			End If

			If Not IsDBNull(.IcSincronizado) Then
				cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				cmd.Parameters("@Ic_Sincronizado").Value = DBNull.Value
			End If

			If (.NmContaGerencial IsNot Nothing) Then
				cmd.Parameters("@Nm_ContaGerencial").Value = .NmContaGerencial
			Else
				cmd.Parameters("@Nm_ContaGerencial").Value = DBNull.Value
			End If
		End With

	   Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch exGeneric As Exception
            Throw exGeneric
        End Try
	End Sub

	''' <summary>
	''' Deletes one account of one user. Unlike the query methods, both keys are assigned
	''' unconditionally, so a 0 is sent as 0 rather than omitted or turned into NULL.
	''' </summary>
	Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdContaGerencial As Integer, ByRef CdPessoaUsuaria As Integer) Implements IContaGerencialDAL._excluir
		Dim cmd As Common.DbCommand = Me._consultarComandoExcluir(BDados.Conexao, CdContaGerencial, CdPessoaUsuaria)

		cmd.Parameters("@Cd_ContaGerencial").Value = CdContaGerencial
		cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

		Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch exGeneric As Exception
            Throw exGeneric
        End Try
	End Sub

	''' <summary>
	''' Reports whether the existence query returns a non-empty first column. ExecuteScalar gives
	''' Nothing when no row comes back, and VB compares Nothing as an empty string. So no row yields
	''' False, while a returned value such as 1 yields True.
	''' </summary>
	Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdContaGerencial As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IContaGerencialDAL._existe
		Dim SQL As String = ContaGerencialDALSQL._existeSQLSelect(CdContaGerencial, CdPessoaUsuaria)
		Dim cmd As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))
		Dim IcExiste As String

        If CdContaGerencial <> 0 Then
            With cmd
                .Parameters.Add("@CdContaGerencial", SqlDbType.Int)
                .Parameters("@CdContaGerencial").Value = CdContaGerencial
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

		Try
			IcExiste = CStr(cmd.ExecuteScalar)
			If IcExiste <> String.Empty Then
				Return True
			End If
			Return False
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
		Catch exGeneric As Exception
			Throw exGeneric
		End Try
	End Function
	''' <summary>
	''' Returns the scalar from _consultarSQLSelectIdentificador as an Integer. If no row comes
	''' back, ExecuteScalar returns Nothing, and CInt turns that into 0.
	''' </summary>
	Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IContaGerencialDAL._consultarIdentificador
		Dim SQL As String = ContaGerencialDALSQL._consultarSQLSelectIdentificador()
		Dim cmd As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))
		Try
			Return CInt(cmd.ExecuteScalar)
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
		Catch exGeneric As Exception
			Throw exGeneric
		End Try
	End Function

	''' <summary>
	''' Reads the stored checksum for one account and user. A NULL column returns Nothing, which
	''' becomes 0 for an Integer result, so callers cannot tell a NULL checksum from a stored 0.
	''' </summary>
	Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdContaGerencial As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements IContaGerencialDAL._obterNoCheckSum
		Dim SQL As String = ContaGerencialDALSQL._obterNoCheckSumSQLSelect(CdContaGerencial, CdPessoaUsuaria)
		Dim cmd As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))

		If CdContaGerencial <> 0 Then
			With cmd
				.Parameters.Add("@CdContaGerencial", SqlDbType.Int)
				.Parameters("@CdContaGerencial").Value = CdContaGerencial
			End With
		End If

		If CdPessoaUsuaria <> 0 Then
			With cmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		Try
			' The scalar is fetched once to test for DBNull and a second time to read the value,
			' so the query runs twice on the same connection.
			If IsDBNull(cmd.ExecuteScalar()) Then
				Return Nothing
			Else
				Return CInt(cmd.ExecuteScalar)
			End If
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
		Catch exGeneric As Exception
			Throw exGeneric
		End Try
	End Function

#End Region

#Region " Manter SaldoDiarioConta "

    ''' <summary>
    ''' Refreshes a user's daily balances in two steps. First it runs the per-user statement in
    ''' _saldoDiarioContaGerencial, then it calls pSaldoDiarioContaGerencial_AtualizaSaldo. The two
    ''' are separate commands on the same connection, and the stored procedure runs only if the
    ''' first step did not throw.
    ''' </summary>
    Private Function _atualizaSaldoContaGerencialComStoreProcedure(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) As Boolean Implements IContaGerencialDAL._atualizaSaldoContaGerencialComStoreProcedure
        _saldoDiarioContaGerencial(BDados, CdPessoaUsuaria)

        Dim CMD As New SqlCommand("pSaldoDiarioContaGerencial_AtualizaSaldo", CType(BDados.Conexao, SqlConnection))
        CMD.CommandType = CommandType.StoredProcedure

        With CMD
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int).Direction = ParameterDirection.Input
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            ' @No_Retorno and @Ds_Erro are output parameters that the procedure fills. Their
            ' values can be read only after execution, which is why they are checked after
            ' ExecuteScalar; its own result is discarded.
            .Parameters.Add("@No_Retorno", SqlDbType.Int).Direction = ParameterDirection.Output
            .Parameters.Add("@Ds_Erro", SqlDbType.VarChar, 300).Direction = ParameterDirection.Output
        End With

        Try
            CMD.ExecuteScalar()
            ' A positive return code becomes a plain Exception carrying the procedure's message of
            ' up to 300 characters. The generic handler below catches and rethrows it, so callers
            ' receive a System.Exception, not an ExecuteSqlException. The method never returns
            ' False: it returns True or throws.
            If CMD.Parameters("@No_Retorno").Value > 0 Then
                Throw New System.Exception(CMD.Parameters("@Ds_Erro").Value.ToString)
            End If
            Return True
        Catch ex As SqlException
            Throw (New ExecuteSqlException(MergeSqlEParametro(CMD, ex), ex))
        Catch exGeneric As Exception
            Throw exGeneric
        End Try
    End Function

    Private Sub _saldoDiarioContaGerencial(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) Implements IContaGerencialDAL._saldoDiarioContaGerencial
        Dim SQL As String
        SQL = ContaGerencialDALSQL.ConsultarSaldoDiarioContaGerencialSQLDelete()

        Dim CMD As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))

        With CMD
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        End With

        Try
            CMD.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(CMD, ex), ex)
        Catch exGeneric As System.Exception
            Throw exGeneric
        End Try
    End Sub

#End Region
#Region " Manter checksum"

    ''' <summary>
    ''' Writes the checksum for one account. The command from _obterComandoCheckSumDeRegistroPAF
    ''' takes only the two keys, and a key of 0 is sent as NULL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ContaGerencialBO As ContaGerencialBO) Implements IContaGerencialDAL._atualizarCheckSumDeRegistroPAF
        Dim cmd As Common.DbCommand = Me._obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With ContaGerencialBO
            If (.CdContaGerencial <> CInt(Nothing)) Then
                cmd.Parameters("@Cd_ContaGerencial").Value = .CdContaGerencial
            Else
                cmd.Parameters("@Cd_ContaGerencial").Value = DBNull.Value
            End If

            If (.CdPessoaUsuaria <> CInt(Nothing)) Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If

        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch exGeneric As Exception
            Throw exGeneric
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-wide checksum statement. It binds no parameters, so the SQL text alone
    ''' decides which rows it touches.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IContaGerencialDAL._atualizarCheckSumDeTabelaPAF

        Dim cmd As Common.DbCommand = Me._obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch exGeneric As Exception
            Throw exGeneric
        End Try
    End Sub

    ''' <summary>
    ''' Função que verifica se existe registro alterado sem o CheckSum do PAF correto
    ''' se o resultado for True o registro estara com o modificado e sem a assinatura
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IContaGerencialDAL._validarCheckSumDeTabelaPAF
        ' The scalar is compared with 0 through late binding. A result of 0 gives True; any other
        ' number, such as 3, gives False.
        Dim SQL As String = ContaGerencialDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim cmd As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))
        Dim Retorno As Boolean = False

        Try
            If cmd.ExecuteScalar = 0 Then
                Retorno = True
            End If
            Return Retorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch exGeneric As Exception
            Throw exGeneric
        End Try
    End Function

    ''' <summary>
    ''' Se o resultado for True o registro estara com o modificado e sem a assinatura pois sofreu uma alteracao
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ContaGerencialBO As ContaGerencialBO) As Boolean Implements IContaGerencialDAL._validarCheckSumDeRegistroPAF
        ' Keys are added with AddWithValue only when nonzero, so their type is inferred as Int
        ' from the Integer value. Both keys must be nonzero whenever the SQL references them, or
        ' execution reports a missing parameter.
        Dim SQL As String = ContaGerencialDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim cmd As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))
        Dim Retorno As Boolean
        With ContaGerencialBO
            If (.CdContaGerencial <> CInt(Nothing)) Then
                cmd.Parameters.AddWithValue("@Cd_ContaGerencial", .CdContaGerencial)
            End If

            If (.CdPessoaUsuaria <> CInt(Nothing)) Then
                cmd.Parameters.AddWithValue("@Cd_PessoaUsuaria", .CdPessoaUsuaria)
            End If
        End With

        Try
            ' Retorno starts as False by default, so only a result of 0 sets it to True.
            If cmd.ExecuteScalar = 0 Then
                Retorno = True
            End If
            Return Retorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch exGeneric As Exception
            Throw exGeneric
        End Try
    End Function
#End Region

    Private Function _consultarContaGerencialDespesas(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) As Common.DbDataReader Implements IContaGerencialDAL._consultarContaGerencialDespesas
        Dim SQL As String = ContaGerencialDALSQL._consultarContaGerencialDespesasSQLSelect(CdPessoaUsuaria)
        Dim cmd As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))


        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch exGeneric As Exception
            Throw exGeneric
        End Try
    End Function

    ''' <summary>
    ''' Runs the statement from _excluirLancamentoContaGerencialSQL for one user and NoReceita. Both
    ''' values are always bound, including zero, and the affected-row count is discarded.
    ''' </summary>
    Private Sub _excluirLancamentoContaGerencial(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoReceita As Integer) Implements IContaGerencialDAL._excluirLancamentoContaGerencial
        Dim SQL As String = ContaGerencialDALSQL._excluirLancamentoContaGerencialSQL()
        Dim cmd As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))


        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@NoReceita", SqlDbType.Int)
            .Parameters("@NoReceita").Value = NoReceita
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch exGeneric As Exception
            Throw exGeneric
        End Try
    End Sub

    Private Sub _incluirLancamentoContaGerencial(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoReceita As Integer) Implements IContaGerencialDAL._incluirLancamentoContaGerencial
        Dim SQL As String = ContaGerencialDALSQL._excluirLancamentoContaGerencialSQL()
        Dim cmd As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With


        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch exGeneric As Exception
            Throw exGeneric
        End Try
    End Sub

    ''' <summary>
    ''' Returns the scalar from _somarLancamentoContaGerencialSQL, converted implicitly to Decimal
    ''' on return. If no row comes back, the scalar is Nothing, which converts to 0. The query's
    ''' first column must hold a numeric value.
    ''' </summary>
    Private Function _somarLancamentoContaGerencial(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoReceita As Integer) As Decimal Implements IContaGerencialDAL._somarLancamentoContaGerencial
        Dim SQL As String = ContaGerencialDALSQL._somarLancamentoContaGerencialSQL()
        Dim cmd As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@NoReceita", SqlDbType.Int)
            .Parameters("@NoReceita").Value = NoReceita
        End With

        Try
            Return cmd.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch exGeneric As Exception
            Throw exGeneric
        End Try
    End Function

#Region " Proprias Metodos "

	''' <summary>
	''' Builds the insert command with every parameter declared but no value set; _incluir must fill
	''' each one before execution. The sizes 10 on Int and 6 on Bit parameters are ignored for
	''' fixed-length types. The last argument names a source column, which matters only when the
	''' command is used through a DataAdapter.
	''' </summary>
	Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
		Dim SQL As String = ContaGerencialDALSQL._consultarSQLInsert()

		Dim cmd As New SqlCommand(SQL, CType(conexao, SqlConnection))

		cmd.Parameters.Add("@Cd_ContaDRE", Data.SqlDbType.Int, 10, "Cd_ContaDRE")
		cmd.Parameters.Add("@Cd_ContaGerencial", Data.SqlDbType.Int, 10, "Cd_ContaGerencial")
		cmd.Parameters.Add("@Cd_ContaPosicaoLiquidez", Data.SqlDbType.Int, 10, "Cd_ContaPosicaoLiquidez")
		cmd.Parameters.Add("@Cd_Despesa", Data.SqlDbType.Int, 10, "Cd_Despesa")
		cmd.Parameters.Add("@Cd_LancDespesa", Data.SqlDbType.Int, 10, "Cd_LancDespesa")
		cmd.Parameters.Add("@Cd_Nivel1", Data.SqlDbType.Int, 10, "Cd_Nivel1")
		cmd.Parameters.Add("@Cd_Nivel2", Data.SqlDbType.Int, 10, "Cd_Nivel2")
		cmd.Parameters.Add("@Cd_Nivel3", Data.SqlDbType.Int, 10, "Cd_Nivel3")
		cmd.Parameters.Add("@Cd_Nivel4", Data.SqlDbType.Int, 10, "Cd_Nivel4")
		cmd.Parameters.Add("@Cd_Nivel5", Data.SqlDbType.Int, 10, "Cd_Nivel5")
		cmd.Parameters.Add("@Cd_PessoaUsuaria", Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		cmd.Parameters.Add("@Ic_Folha", Data.SqlDbType.Bit, 6, "Ic_Folha")
		cmd.Parameters.Add("@Ic_Sincronizado", Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
		' Because the VarChar size is 60, a longer name is cut to 60 characters when sent.
		cmd.Parameters.Add("@Nm_ContaGerencial", Data.SqlDbType.VarChar, 60, "Nm_ContaGerencial")

		Return cmd
	End Function

	''' <summary>
	''' Declares the same parameter set as _consultarComandoIncluir, over the update SQL. The list
	''' must keep every name that _alterar assigns, since indexing the collection by an undeclared
	''' name throws IndexOutOfRangeException.
	''' </summary>
	Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
		Dim SQL As String = ContaGerencialDALSQL._consultarSQLUpdate()

		Dim cmd As New SqlCommand(SQL, CType(conexao, SqlConnection))

		cmd.Parameters.Add("@Cd_ContaDRE", Data.SqlDbType.Int, 10, "Cd_ContaDRE")
		cmd.Parameters.Add("@Cd_ContaGerencial", Data.SqlDbType.Int, 10, "Cd_ContaGerencial")
		cmd.Parameters.Add("@Cd_ContaPosicaoLiquidez", Data.SqlDbType.Int, 10, "Cd_ContaPosicaoLiquidez")
		cmd.Parameters.Add("@Cd_Despesa", Data.SqlDbType.Int, 10, "Cd_Despesa")
		cmd.Parameters.Add("@Cd_LancDespesa", Data.SqlDbType.Int, 10, "Cd_LancDespesa")
		cmd.Parameters.Add("@Cd_Nivel1", Data.SqlDbType.Int, 10, "Cd_Nivel1")
		cmd.Parameters.Add("@Cd_Nivel2", Data.SqlDbType.Int, 10, "Cd_Nivel2")
		cmd.Parameters.Add("@Cd_Nivel3", Data.SqlDbType.Int, 10, "Cd_Nivel3")
		cmd.Parameters.Add("@Cd_Nivel4", Data.SqlDbType.Int, 10, "Cd_Nivel4")
		cmd.Parameters.Add("@Cd_Nivel5", Data.SqlDbType.Int, 10, "Cd_Nivel5")
		cmd.Parameters.Add("@Cd_PessoaUsuaria", Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		cmd.Parameters.Add("@Ic_Folha", Data.SqlDbType.Bit, 6, "Ic_Folha")
		cmd.Parameters.Add("@Ic_Sincronizado", Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
		cmd.Parameters.Add("@Nm_ContaGerencial", Data.SqlDbType.VarChar, 60, "Nm_ContaGerencial")

		Return cmd
	End Function

	''' <summary>
	''' Declares the two key parameters of the delete statement; _excluir sets their values after
	''' this returns.
	''' </summary>
	Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdContaGerencial As Integer, ByRef CdPessoaUsuaria As Integer) As Common.DbCommand
		Dim SQL As String = ContaGerencialDALSQL._consultarSQLDelete()

		Dim cmd As New SqlCommand(SQL, CType(conexao, SqlConnection))

		cmd.Parameters.Add("@Cd_ContaGerencial", Data.SqlDbType.Int, 10, "Cd_ContaGerencial")
		cmd.Parameters.Add("@Cd_PessoaUsuaria", Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")

		Return cmd
	End Function

	''' <summary>
	''' Builds the command for the per-record checksum update, declaring only the account and user
	''' keys, which _atualizarCheckSumDeRegistroPAF then fills.
	''' </summary>
	Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
		Dim SQL As String = ContaGerencialDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

		Dim cmd As New SqlCommand(SQL, CType(conexao, SqlConnection))

		cmd.Parameters.Add("@Cd_ContaGerencial", Data.SqlDbType.Int, 10, "Cd_ContaGerencial")
		cmd.Parameters.Add("@Cd_PessoaUsuaria", Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")

		Return cmd
	End Function

	''' <summary>
	''' Builds the command for the table-wide checksum update; it has no parameters, so it is
	''' executed exactly as returned.
	''' </summary>
	Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
		Dim SQL As String = ContaGerencialDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

		Dim cmd As New SqlCommand(SQL, CType(conexao, SqlConnection))

		Return cmd
	End Function

#End Region
End Class
