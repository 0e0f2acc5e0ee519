' Reads and writes consolidated managerial-account rows in SQL Server, each identified by result
' center, managerial account, user person, year and month, and carrying a sync flag plus thirteen
' result values. Every public method takes its SQL text from LanContaGerencialConsolidadoDALSQL,
' builds an SqlCommand on the connection held by BancoDeDados, binds parameters and executes it.
' Query methods bind a filter parameter only for nonzero arguments, while write methods fill every
' slot of a command made by the private factories at the end, sending DBNull for absent values.
' The checksum methods stamp and check a stored check value per row or for the whole table, and
' report synchronized when the check query yields 0.
Option Explicit On

Imports System.Data.SqlClient
Imports System.Data.Common

Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor
Imports BriviLio.Valor.Comum.Formato
Imports BriviLio.Valor.Comum.Validador

''' <summary>
''' Holds no fields, so each call builds fresh commands and nothing carries over between calls. The
''' connection is never opened or closed here; it must already be open when any method runs, since
''' SqlCommand execution requires an open connection.
''' </summary>
Public Class LanContaGerencialConsolidadoDALSqlServer
	Implements ILanContaGerencialConsolidadoDAL

#Region "Consultar"
	''' <summary>
	''' Returns the rows matching any combination of the five key filters. A zero argument means "do
	''' not filter on this column", so calling with all defaults passes no parameters at all.
	''' </summary>
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCentroDeResultado As Integer = 0, Optional ByVal CdContaGerencial As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoAno As Integer = 0, Optional ByVal NoMes As Integer = 0) As System.Data.Common.DbDataReader Implements ILanContaGerencialConsolidadoDAL._consultar
		' The SQL builder receives the same five values as the binding below, so the placeholders
		' in its text have to line up with exactly the parameters added here; a placeholder
		' without a bound parameter makes SQL Server reject the command.
		Dim consultarSQLSelect As String = LanContaGerencialConsolidadoDALSQL._consultarSQLSelect(CdCentroDeResultado, CdContaGerencial, CdPessoaUsuaria, NoAno, NoMes)
		' DirectCast throws InvalidCastException when BDados.Conexao is not an SqlConnection, so
		' this class only works with a SqlClient connection.
		Dim consultarComando As New SqlCommand(consultarSQLSelect, DirectCast(BDados.Conexao, SqlConnection))

		' Filter placeholders here are named without underscores (@CdCentroDeResultado), unlike
		' the @Cd_CentroDeResultado names in the insert, update, delete and checksum commands;
		' each name must match the text its own builder produces. Example: CdContaGerencial = 7
		' with the rest 0 binds only @CdContaGerencial = 7.
		If CdCentroDeResultado <> 0 Then
			With consultarComando
				.Parameters.Add("@CdCentroDeResultado", SqlDbType.Int)
				.Parameters("@CdCentroDeResultado").Value = CdCentroDeResultado
			End With
		End If
		If CdContaGerencial <> 0 Then
			With consultarComando
				.Parameters.Add("@CdContaGerencial", SqlDbType.Int)
				.Parameters("@CdContaGerencial").Value = CdContaGerencial
			End With
		End If
		If CdPessoaUsuaria <> 0 Then
			With consultarComando
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If NoAno <> 0 Then
			With consultarComando
				.Parameters.Add("@NoAno", SqlDbType.Int)
				.Parameters("@NoAno").Value = NoAno
			End With
		End If
		If NoMes <> 0 Then
			With consultarComando
				.Parameters.Add("@NoMes", SqlDbType.Int)
				.Parameters("@NoMes").Value = NoMes
			End With
		End If

		' The reader goes back to the caller still open and this method never closes it; the
		' caller must close it, and without MARS the same connection cannot run another command
		' until it does.
		Try
			Return consultarComando.ExecuteReader()
		Catch erroSql As SqlException
			' Any database error is rewrapped so the message carries text
			' Conversor.ParaString.MergeSqlEParametro builds from the failing command and the
			' error, while the original SqlException stays available as the inner exception.
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(consultarComando, erroSql), erroSql)
		Catch ex As Exception
			' Errors that are not SqlException, such as the cast of the connection or a closed
			' connection, go back to the caller without wrapping.
			Throw ex
		End Try
	End Function
#End Region

#Region "Obter"
	''' <summary>
	''' Binds parameters the same way as _consultar, zero meaning "not supplied", but takes its text
	''' from _obterSQLSelect. The ByRef arguments are only read, never assigned, so callers see no
	''' change in their variables.
	''' </summary>
	Function _obter(ByRef BDados As BancoDeDados, ByRef CdCentroDeResultado As Integer, ByRef CdContaGerencial As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoAno As Integer, ByRef NoMes As Integer) As System.Data.Common.DbDataReader Implements ILanContaGerencialConsolidadoDAL._obter
		Dim consultarSQLSelect As String = LanContaGerencialConsolidadoDALSQL._obterSQLSelect(CdCentroDeResultado, CdContaGerencial, CdPessoaUsuaria, NoAno, NoMes)
		Dim consultarComando As New SqlCommand(consultarSQLSelect, DirectCast(BDados.Conexao, SqlConnection))

		If CdCentroDeResultado <> 0 Then
			With consultarComando
				.Parameters.Add("@CdCentroDeResultado", SqlDbType.Int)
				.Parameters("@CdCentroDeResultado").Value = CdCentroDeResultado
			End With
		End If
		If CdContaGerencial <> 0 Then
			With consultarComando
				.Parameters.Add("@CdContaGerencial", SqlDbType.Int)
				.Parameters("@CdContaGerencial").Value = CdContaGerencial
			End With
		End If
		If CdPessoaUsuaria <> 0 Then
			With consultarComando
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If NoAno <> 0 Then
			With consultarComando
				.Parameters.Add("@NoAno", SqlDbType.Int)
				.Parameters("@NoAno").Value = NoAno
			End With
		End If
		If NoMes <> 0 Then
			With consultarComando
				.Parameters.Add("@NoMes", SqlDbType.Int)
				.Parameters("@NoMes").Value = NoMes
			End With
		End If

		Try
			' As with _consultar, the caller owns the returned reader and must close it.
			Return consultarComando.ExecuteReader()
		Catch erroSql As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(consultarComando, erroSql), erroSql)
		Catch ex As Exception
			Throw ex
		End Try
	End Function
#End Region

#Region "Incluir"
	''' <summary>
	''' Writes one new row from the business object. The command comes from _consultarComandoIncluir
	''' with all nineteen parameters already declared, so every slot is given a value below, either
	''' real data or DBNull.
	''' </summary>
	Sub _incluir(ByRef BDados As BancoDeDados, ByRef LanContaGerencialConsolidadoBO As LanContaGerencialConsolidadoBO) Implements ILanContaGerencialConsolidadoDAL._incluir
		Dim incluirComando As DbCommand = Me._consultarComandoIncluir(BDados.Conexao)

		' For the three codes and for year and month, zero counts as absent and is stored as NULL.
		' For the flag and the result values only DBNull counts as absent, so a real 0 is stored
		' as 0. Example: NoMes = 0 and VlResultado03 = 0 store NULL in No_Mes and 0 in
		' Vl_Resultado03.
		With LanContaGerencialConsolidadoBO
			If .CdCentroDeResultado <> 0 Then
				incluirComando.Parameters("@Cd_CentroDeResultado").Value = .CdCentroDeResultado
			Else
				incluirComando.Parameters("@Cd_CentroDeResultado").Value = Convert.DBNull
			End If
			If .CdContaGerencial <> 0 Then
				incluirComando.Parameters("@Cd_ContaGerencial").Value = .CdContaGerencial
			Else
				incluirComando.Parameters("@Cd_ContaGerencial").Value = Convert.DBNull
			End If
			If .CdPessoaUsuaria <> 0 Then
				incluirComando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				incluirComando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
			End If
			' IsDBNull is True only for a DBNull value, so anything else in IcSincronizado,
			' Nothing included, is passed through to the parameter as it is.
			If Not IsDBNull(.IcSincronizado) Then
				incluirComando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				incluirComando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			End If
			If .NoAno <> 0 Then
				incluirComando.Parameters("@No_Ano").Value = .NoAno
			Else
				incluirComando.Parameters("@No_Ano").Value = Convert.DBNull
			End If
			If .NoMes <> 0 Then
				incluirComando.Parameters("@No_Mes").Value = .NoMes
			Else
				incluirComando.Parameters("@No_Mes").Value = Convert.DBNull
			End If
			' The thirteen result fields follow one pattern; adding a column means adding it here,
			' in _alterar and in both parameter factories, with the same name in each place.
			If Not IsDBNull(.VlResultado) Then
				incluirComando.Parameters("@Vl_Resultado").Value = .VlResultado
			Else
				incluirComando.Parameters("@Vl_Resultado").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlResultado01) Then
				incluirComando.Parameters("@Vl_Resultado01").Value = .VlResultado01
			Else
				incluirComando.Parameters("@Vl_Resultado01").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlResultado02) Then
				incluirComando.Parameters("@Vl_Resultado02").Value = .VlResultado02
			Else
				incluirComando.Parameters("@Vl_Resultado02").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlResultado03) Then
				incluirComando.Parameters("@Vl_Resultado03").Value = .VlResultado03
			Else
				incluirComando.Parameters("@Vl_Resultado03").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlResultado04) Then
				incluirComando.Parameters("@Vl_Resultado04").Value = .VlResultado04
			Else
				incluirComando.Parameters("@Vl_Resultado04").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlResultado05) Then
				incluirComando.Parameters("@Vl_Resultado05").Value = .VlResultado05
			Else
				incluirComando.Parameters("@Vl_Resultado05").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlResultado06) Then
				incluirComando.Parameters("@Vl_Resultado06").Value = .VlResultado06
			Else
				incluirComando.Parameters("@Vl_Resultado06").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlResultado07) Then
				incluirComando.Parameters("@Vl_Resultado07").Value = .VlResultado07
			Else
				incluirComando.Parameters("@Vl_Resultado07").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlResultado08) Then
				incluirComando.Parameters("@Vl_Resultado08").Value = .VlResultado08
			Else
				incluirComando.Parameters("@Vl_Resultado08").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlResultado09) Then
				incluirComando.Parameters("@Vl_Resultado09").Value = .VlResultado09
			Else
				incluirComando.Parameters("@Vl_Resultado09").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlResultado10) Then
				incluirComando.Parameters("@Vl_Resultado10").Value = .VlResultado10
			Else
				incluirComando.Parameters("@Vl_Resultado10").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlResultado11) Then
				incluirComando.Parameters("@Vl_Resultado11").Value = .VlResultado11
			Else
				incluirComando.Parameters("@Vl_Resultado11").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlResultado12) Then
				incluirComando.Parameters("@Vl_Resultado12").Value = .VlResultado12
			Else
				incluirComando.Parameters("@Vl_Resultado12").Value = Convert.DBNull
			End If
		End With

		Try
			' ExecuteNonQuery's affected-row count is discarded, so a statement that inserts
			' nothing raises no error here.
			incluirComando.ExecuteNonQuery()
		Catch erroSql As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(incluirComando, erroSql), erroSql)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub
#End Region

#Region "Alterar"
	''' <summary>
	''' Updates from the business object with exactly the same mapping rules as _incluir: zero
	''' codes, year and month become NULL, and only DBNull counts as absent for the flag and result
	''' values. Which parameters select the target row and which are written is decided by the text
	''' from _consultarSQLUpdate.
	''' </summary>
	Sub _alterar(ByRef BDados As BancoDeDados, ByRef LanContaGerencialConsolidadoBO As LanContaGerencialConsolidadoBO) Implements ILanContaGerencialConsolidadoDAL._alterar
		' The update command declares the same nineteen parameters as the insert command, so every
		' slot gets a value below.
		Dim alterarComando As DbCommand = Me._consultarComandoAtualizar(BDados.Conexao)

		With LanContaGerencialConsolidadoBO
			If .CdCentroDeResultado <> 0 Then
				alterarComando.Parameters("@Cd_CentroDeResultado").Value = .CdCentroDeResultado
			Else
				alterarComando.Parameters("@Cd_CentroDeResultado").Value = Convert.DBNull
			End If
			If .CdContaGerencial <> 0 Then
				alterarComando.Parameters("@Cd_ContaGerencial").Value = .CdContaGerencial
			Else
				alterarComando.Parameters("@Cd_ContaGerencial").Value = Convert.DBNull
			End If
			If .CdPessoaUsuaria <> 0 Then
				alterarComando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				alterarComando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
			End If
			If Not IsDBNull(.IcSincronizado) Then
				alterarComando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				alterarComando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			End If
			If .NoAno <> 0 Then
				alterarComando.Parameters("@No_Ano").Value = .NoAno
			Else
				alterarComando.Parameters("@No_Ano").Value = Convert.DBNull
			End If
			If .NoMes <> 0 Then
				alterarComando.Parameters("@No_Mes").Value = .NoMes
			Else
				alterarComando.Parameters("@No_Mes").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlResultado) Then
				alterarComando.Parameters("@Vl_Resultado").Value = .VlResultado
			Else
				alterarComando.Parameters("@Vl_Resultado").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlResultado01) Then
				alterarComando.Parameters("@Vl_Resultado01").Value = .VlResultado01
			Else
				alterarComando.Parameters("@Vl_Resultado01").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlResultado02) Then
				alterarComando.Parameters("@Vl_Resultado02").Value = .VlResultado02
			Else
				alterarComando.Parameters("@Vl_Resultado02").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlResultado03) Then
				alterarComando.Parameters("@Vl_Resultado03").Value = .VlResultado03
			Else
				alterarComando.Parameters("@Vl_Resultado03").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlResultado04) Then
				alterarComando.Parameters("@Vl_Resultado04").Value = .VlResultado04
			Else
				alterarComando.Parameters("@Vl_Resultado04").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlResultado05) Then
				alterarComando.Parameters("@Vl_Resultado05").Value = .VlResultado05
			Else
				alterarComando.Parameters("@Vl_Resultado05").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlResultado06) Then
				alterarComando.Parameters("@Vl_Resultado06").Value = .VlResultado06
			Else
				alterarComando.Parameters("@Vl_Resultado06").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlResultado07) Then
				alterarComando.Parameters("@Vl_Resultado07").Value = .VlResultado07
			Else
				alterarComando.Parameters("@Vl_Resultado07").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlResultado08) Then
				alterarComando.Parameters("@Vl_Resultado08").Value = .VlResultado08
			Else
				alterarComando.Parameters("@Vl_Resultado08").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlResultado09) Then
				alterarComando.Parameters("@Vl_Resultado09").Value = .VlResultado09
			Else
				alterarComando.Parameters("@Vl_Resultado09").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlResultado10) Then
				alterarComando.Parameters("@Vl_Resultado10").Value = .VlResultado10
			Else
				alterarComando.Parameters("@Vl_Resultado10").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlResultado11) Then
				alterarComando.Parameters("@Vl_Resultado11").Value = .VlResultado11
			Else
				alterarComando.Parameters("@Vl_Resultado11").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlResultado12) Then
				alterarComando.Parameters("@Vl_Resultado12").Value = .VlResultado12
			Else
				alterarComando.Parameters("@Vl_Resultado12").Value = Convert.DBNull
			End If
		End With

		Try
			' The affected-row count is discarded, so updating a key that matches no row passes
			' silently.
			alterarComando.ExecuteNonQuery()
		Catch erroSql As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(alterarComando, erroSql), erroSql)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub
#End Region

#Region "Excluir"
	''' <summary>
	''' Deletes by the five key values. Unlike the insert and update paths, zero is not mapped to
	''' NULL here: every key is sent as given, so a zero year is matched as the value 0.
	''' </summary>
	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCentroDeResultado As Integer, ByRef CdContaGerencial As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoAno As Integer, ByRef NoMes As Integer) Implements ILanContaGerencialConsolidadoDAL._excluir
		' The factory receives the key values but only declares the parameters; their values are
		' assigned in the next lines.
		Dim excluirComando As DbCommand = Me._consultarComandoExcluir(BDados.Conexao, CdCentroDeResultado, CdContaGerencial, CdPessoaUsuaria, NoAno, NoMes)

		excluirComando.Parameters("@Cd_CentroDeResultado").Value = CdCentroDeResultado
		excluirComando.Parameters("@Cd_ContaGerencial").Value = CdContaGerencial
		excluirComando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
		excluirComando.Parameters("@No_Ano").Value = NoAno
		excluirComando.Parameters("@No_Mes").Value = NoMes

		Try
			' No check on how many rows were removed; a key with no matching row simply deletes
			' nothing.
			excluirComando.ExecuteNonQuery()
		Catch erroSql As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(excluirComando, erroSql), erroSql)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub
#End Region

#Region "Existe"
	''' <summary>
	''' Reports whether a row matches the given filters, binding parameters the same way as
	''' _consultar, zero meaning no filter.
	''' </summary>
	Function _existe(ByRef BDados As BancoDeDados, ByRef CdCentroDeResultado As Integer, ByRef CdContaGerencial As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoAno As Integer, ByRef NoMes As Integer) As Boolean Implements ILanContaGerencialConsolidadoDAL._existe
		Dim consultarSQLSelect As String = LanContaGerencialConsolidadoDALSQL._existeSQLSelect(CdCentroDeResultado, CdContaGerencial, CdPessoaUsuaria, NoAno, NoMes)
		Dim consultarComando As New SqlCommand(consultarSQLSelect, DirectCast(BDados.Conexao, SqlConnection))
		Dim retorno As String

		If CdCentroDeResultado <> 0 Then
			With consultarComando
				.Parameters.Add("@CdCentroDeResultado", SqlDbType.Int)
				.Parameters("@CdCentroDeResultado").Value = CdCentroDeResultado
			End With
		End If
		If CdContaGerencial <> 0 Then
			With consultarComando
				.Parameters.Add("@CdContaGerencial", SqlDbType.Int)
				.Parameters("@CdContaGerencial").Value = CdContaGerencial
			End With
		End If
		If CdPessoaUsuaria <> 0 Then
			With consultarComando
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If NoAno <> 0 Then
			With consultarComando
				.Parameters.Add("@NoAno", SqlDbType.Int)
				.Parameters("@NoAno").Value = NoAno
			End With
		End If
		If NoMes <> 0 Then
			With consultarComando
				.Parameters.Add("@NoMes", SqlDbType.Int)
				.Parameters("@NoMes").Value = NoMes
			End With
		End If

		Try
			' ExecuteScalar reads the first column of the first row. With no rows it gives
			' Nothing, CType turns that into a Nothing string, and VB compares Nothing as equal to
			' String.Empty, so the method returns False. A row whose first value converts to a
			' non-empty string such as "1" returns True.
			retorno = CType(consultarComando.ExecuteScalar(), String)
			If retorno <> String.Empty Then
				Return True
			Else
				Return False
			End If
		Catch erroSql As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(consultarComando, erroSql), erroSql)
		Catch ex As Exception
			Throw ex
		End Try
	End Function
#End Region

#Region "ConsultarIdentificador"
	''' <summary>
	''' Runs a parameterless query and returns its single value as an Integer.
	''' </summary>
	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ILanContaGerencialConsolidadoDAL._consultarIdentificador
		Dim consultarSQLSelect As String = LanContaGerencialConsolidadoDALSQL._consultarSQLSelectIdentificador()
		Dim consultarComando As New SqlCommand(consultarSQLSelect, DirectCast(BDados.Conexao, SqlConnection))
		Dim identificador As Integer

		Try
			' When the query returns no rows ExecuteScalar gives Nothing, and CType(Nothing,
			' Integer) gives 0, so an empty result comes back as 0.
			identificador = CType(consultarComando.ExecuteScalar(), Integer)
			Return identificador
		Catch erroSql As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(consultarComando, erroSql), erroSql)
		Catch ex As Exception
			Throw ex
		End Try
	End Function
#End Region

#Region "NoCheckSum"
	''' <summary>
	''' Reads the stored check value for the row picked by the filters, binding parameters like
	''' _consultar with zero meaning not supplied.
	''' </summary>
	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCentroDeResultado As Integer, ByRef CdContaGerencial As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoAno As Integer, ByRef NoMes As Integer) As Integer Implements ILanContaGerencialConsolidadoDAL._obterNoCheckSum
		Dim consultarSQLSelect As String = LanContaGerencialConsolidadoDALSQL._obterNoCheckSumSQLSelect(CdCentroDeResultado, CdContaGerencial, CdPessoaUsuaria, NoAno, NoMes)
		Dim consultarComando As New SqlCommand(consultarSQLSelect, DirectCast(BDados.Conexao, SqlConnection))
		If CdCentroDeResultado <> 0 Then
			With consultarComando
				.Parameters.Add("@CdCentroDeResultado", SqlDbType.Int)
				.Parameters("@CdCentroDeResultado").Value = CdCentroDeResultado
			End With
		End If
		If CdContaGerencial <> 0 Then
			With consultarComando
				.Parameters.Add("@CdContaGerencial", SqlDbType.Int)
				.Parameters("@CdContaGerencial").Value = CdContaGerencial
			End With
		End If
		If CdPessoaUsuaria <> 0 Then
			With consultarComando
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If NoAno <> 0 Then
			With consultarComando
				.Parameters.Add("@NoAno", SqlDbType.Int)
				.Parameters("@NoAno").Value = NoAno
			End With
		End If
		If NoMes <> 0 Then
			With consultarComando
				.Parameters.Add("@NoMes", SqlDbType.Int)
				.Parameters("@NoMes").Value = NoMes
			End With
		End If
		Try
			' A NULL check value, or no row at all once converted, comes back as 0, so callers
			' cannot tell a missing checksum from a stored zero.
			If IsDBNull(consultarComando.ExecuteScalar()) Then
				Return 0
			Else
				Return CType(consultarComando.ExecuteScalar(), Integer)
			End If
		Catch erroSql As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(consultarComando, erroSql), erroSql)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Asks the database to recompute the check value of one row. Only the five key fields are
	''' bound; zero keys are sent as NULL, as in _incluir.
	''' </summary>
	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef LanContaGerencialConsolidadoBO As LanContaGerencialConsolidadoBO) Implements ILanContaGerencialConsolidadoDAL._atualizarCheckSumDeRegistroPAF
		' The command text comes from _selectUpDateCheckSumDeRegistroPAFSQL through the factory
		' below, which declares just the five key parameters filled here.
		Dim alterarComando As System.Data.Common.DbCommand = Me._obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

		With LanContaGerencialConsolidadoBO
			If .CdCentroDeResultado <> 0 Then
				alterarComando.Parameters("@Cd_CentroDeResultado").Value = .CdCentroDeResultado
			Else
				alterarComando.Parameters("@Cd_CentroDeResultado").Value = Convert.DBNull
			End If
			If .CdContaGerencial <> 0 Then
				alterarComando.Parameters("@Cd_ContaGerencial").Value = .CdContaGerencial
			Else
				alterarComando.Parameters("@Cd_ContaGerencial").Value = Convert.DBNull
			End If
			If .CdPessoaUsuaria <> 0 Then
				alterarComando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				alterarComando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
			End If
			If .NoAno <> 0 Then
				alterarComando.Parameters("@No_Ano").Value = .NoAno
			Else
				alterarComando.Parameters("@No_Ano").Value = Convert.DBNull
			End If
			If .NoMes <> 0 Then
				alterarComando.Parameters("@No_Mes").Value = .NoMes
			Else
				alterarComando.Parameters("@No_Mes").Value = Convert.DBNull
			End If
		End With

		Try
			alterarComando.ExecuteNonQuery()
		Catch erroSql As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(alterarComando, erroSql), erroSql)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Runs one parameterless statement that refreshes the table-level check value; nothing is read
	''' back.
	''' </summary>
	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As Comum.BancoDeDados) Implements ILanContaGerencialConsolidadoDAL._atualizarCheckSumDeTabelaPAF
		Dim alterarComando As System.Data.Common.DbCommand = Me._obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

		Try
			alterarComando.ExecuteNonQuery()
		Catch erroSql As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(alterarComando, erroSql), erroSql)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' True when the validation query returns 0, otherwise False. Example: a scalar of 3 yields
	''' False, a scalar of 0 yields True.
	''' </summary>
	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ILanContaGerencialConsolidadoDAL._validarCheckSumDeTabelaPAF
		Dim select_SQL As String = LanContaGerencialConsolidadoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
		Dim select_Comando As New SqlCommand(select_SQL, DirectCast(BDados.Conexao, SqlConnection))
		Dim Sincronizado As Boolean = False
		Try
			' The Object returned by ExecuteScalar is compared with the Integer 0 through late
			' binding, which Option Explicit alone allows.
			If select_Comando.ExecuteScalar() = 0 Then
				Sincronizado = True
			Else
				Sincronizado = False
			End If
			Return Sincronizado
		Catch erroSql As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(select_Comando, erroSql), erroSql)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Checks one row's stored check value against the key taken from the business object. Returns
	''' True only when the query returns 0; the flag starts False, so any other value leaves it
	''' False.
	''' </summary>
	Public Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef LanContaGerencialConsolidadoBO As LanContaGerencialConsolidadoBO) As Boolean Implements ILanContaGerencialConsolidadoDAL._validarCheckSumDeRegistroPAF
		Dim select_SQL As String = LanContaGerencialConsolidadoDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
		Dim select_Comando As New SqlCommand(select_SQL, DirectCast(BDados.Conexao, SqlConnection))
		Dim Sincronizado As Boolean
		' The five parameters are declared before any values are assigned, so they exist even for
		' zero keys; a zero key leaves that parameter's Value unset rather than DBNull, unlike
		' _atualizarCheckSumDeRegistroPAF.
		select_Comando.Parameters.Add("@Cd_CentroDeResultado", SqlDbType.Int, 10, "Cd_CentroDeResultado")
		select_Comando.Parameters.Add("@Cd_ContaGerencial", SqlDbType.Int, 10, "Cd_ContaGerencial")
		select_Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		select_Comando.Parameters.Add("@No_Ano", SqlDbType.Int, 10, "No_Ano")
		select_Comando.Parameters.Add("@No_Mes", SqlDbType.Int, 10, "No_Mes")
		With LanContaGerencialConsolidadoBO
			If .CdCentroDeResultado <> 0 Then select_Comando.Parameters("@Cd_CentroDeResultado").Value = .CdCentroDeResultado
			If .CdContaGerencial <> 0 Then select_Comando.Parameters("@Cd_ContaGerencial").Value = .CdContaGerencial
			If .CdPessoaUsuaria <> 0 Then select_Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			If .NoAno <> 0 Then select_Comando.Parameters("@No_Ano").Value = .NoAno
			If .NoMes <> 0 Then select_Comando.Parameters("@No_Mes").Value = .NoMes
		End With
		Try
			If select_Comando.ExecuteScalar() = 0 Then
				Sincronizado = True
			End If
			Return Sincronizado
		Catch erroSql As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(select_Comando, erroSql), erroSql)
		Catch ex As Exception
			Throw ex
		End Try
	End Function
#End Region

#Region "Consultar Comandos"
	''' <summary>
	''' Builds the insert command with every column parameter declared but no values; _incluir must
	''' fill all nineteen before execution. The fourth argument of Parameters.Add is the source
	''' column name, which matters only when the command is used with a data adapter.
	''' </summary>
	Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
		Dim incluirSQL As String = LanContaGerencialConsolidadoDALSQL._consultarSQLInsert()
		Dim incluirComando As New SqlCommand(incluirSQL, CType(conexao, SqlConnection))

		incluirComando.Parameters.Add("@Cd_CentroDeResultado", SqlDbType.Int, 10, "Cd_CentroDeResultado")
		incluirComando.Parameters.Add("@Cd_ContaGerencial", SqlDbType.Int, 10, "Cd_ContaGerencial")
		incluirComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		' The flag is declared as Bit and the thirteen result values as Decimal, so the values
		' assigned in _incluir must convert to those types when the command runs.
		incluirComando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
		incluirComando.Parameters.Add("@No_Ano", SqlDbType.Int, 10, "No_Ano")
		incluirComando.Parameters.Add("@No_Mes", SqlDbType.Int, 10, "No_Mes")
		incluirComando.Parameters.Add("@Vl_Resultado", SqlDbType.Decimal, 15, "Vl_Resultado")
		incluirComando.Parameters.Add("@Vl_Resultado01", SqlDbType.Decimal, 15, "Vl_Resultado01")
		incluirComando.Parameters.Add("@Vl_Resultado02", SqlDbType.Decimal, 15, "Vl_Resultado02")
		incluirComando.Parameters.Add("@Vl_Resultado03", SqlDbType.Decimal, 15, "Vl_Resultado03")
		incluirComando.Parameters.Add("@Vl_Resultado04", SqlDbType.Decimal, 15, "Vl_Resultado04")
		incluirComando.Parameters.Add("@Vl_Resultado05", SqlDbType.Decimal, 15, "Vl_Resultado05")
		incluirComando.Parameters.Add("@Vl_Resultado06", SqlDbType.Decimal, 15, "Vl_Resultado06")
		incluirComando.Parameters.Add("@Vl_Resultado07", SqlDbType.Decimal, 15, "Vl_Resultado07")
		incluirComando.Parameters.Add("@Vl_Resultado08", SqlDbType.Decimal, 15, "Vl_Resultado08")
		incluirComando.Parameters.Add("@Vl_Resultado09", SqlDbType.Decimal, 15, "Vl_Resultado09")
		incluirComando.Parameters.Add("@Vl_Resultado10", SqlDbType.Decimal, 15, "Vl_Resultado10")
		incluirComando.Parameters.Add("@Vl_Resultado11", SqlDbType.Decimal, 15, "Vl_Resultado11")
		incluirComando.Parameters.Add("@Vl_Resultado12", SqlDbType.Decimal, 15, "Vl_Resultado12")

		Return incluirComando
	End Function

	''' <summary>
	''' Same parameter set and types as the insert factory, paired with the update text; the two
	''' lists must stay in step with the placeholders in their SQL.
	''' </summary>
	Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
		Dim alterarSQL As String = LanContaGerencialConsolidadoDALSQL._consultarSQLUpdate()
		Dim alterarComando As SqlCommand = New SqlCommand(alterarSQL, CType(conexao, SqlConnection))

		alterarComando.Parameters.Add("@Cd_CentroDeResultado", SqlDbType.Int, 10, "Cd_CentroDeResultado")
		alterarComando.Parameters.Add("@Cd_ContaGerencial", SqlDbType.Int, 10, "Cd_ContaGerencial")
		alterarComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		alterarComando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
		alterarComando.Parameters.Add("@No_Ano", SqlDbType.Int, 10, "No_Ano")
		alterarComando.Parameters.Add("@No_Mes", SqlDbType.Int, 10, "No_Mes")
		alterarComando.Parameters.Add("@Vl_Resultado", SqlDbType.Decimal, 15, "Vl_Resultado")
		alterarComando.Parameters.Add("@Vl_Resultado01", SqlDbType.Decimal, 15, "Vl_Resultado01")
		alterarComando.Parameters.Add("@Vl_Resultado02", SqlDbType.Decimal, 15, "Vl_Resultado02")
		alterarComando.Parameters.Add("@Vl_Resultado03", SqlDbType.Decimal, 15, "Vl_Resultado03")
		alterarComando.Parameters.Add("@Vl_Resultado04", SqlDbType.Decimal, 15, "Vl_Resultado04")
		alterarComando.Parameters.Add("@Vl_Resultado05", SqlDbType.Decimal, 15, "Vl_Resultado05")
		alterarComando.Parameters.Add("@Vl_Resultado06", SqlDbType.Decimal, 15, "Vl_Resultado06")
		alterarComando.Parameters.Add("@Vl_Resultado07", SqlDbType.Decimal, 15, "Vl_Resultado07")
		alterarComando.Parameters.Add("@Vl_Resultado08", SqlDbType.Decimal, 15, "Vl_Resultado08")
		alterarComando.Parameters.Add("@Vl_Resultado09", SqlDbType.Decimal, 15, "Vl_Resultado09")
		alterarComando.Parameters.Add("@Vl_Resultado10", SqlDbType.Decimal, 15, "Vl_Resultado10")
		alterarComando.Parameters.Add("@Vl_Resultado11", SqlDbType.Decimal, 15, "Vl_Resultado11")
		alterarComando.Parameters.Add("@Vl_Resultado12", SqlDbType.Decimal, 15, "Vl_Resultado12")

		Return alterarComando
	End Function

	''' <summary>
	''' Declares only the five key parameters for the delete text; the key arguments it receives are
	''' not used here and _excluir assigns the values.
	''' </summary>
	Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdCentroDeResultado As Integer, ByRef CdContaGerencial As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoAno As Integer, ByRef NoMes As Integer) As DbCommand
		Dim excluirSQL As String = LanContaGerencialConsolidadoDALSQL._consultarSQLDelete
		Dim excluirComando As New SqlCommand(excluirSQL, CType(conexao, SqlConnection))

		excluirComando.Parameters.Add("@Cd_CentroDeResultado", SqlDbType.Int, 10, "Cd_CentroDeResultado")
		excluirComando.Parameters.Add("@Cd_ContaGerencial", SqlDbType.Int, 10, "Cd_ContaGerencial")
		excluirComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		excluirComando.Parameters.Add("@No_Ano", SqlDbType.Int, 10, "No_Ano")
		excluirComando.Parameters.Add("@No_Mes", SqlDbType.Int, 10, "No_Mes")

		Return excluirComando
	End Function

	''' <summary>
	''' Declares the five key parameters used by the per-row checksum update;
	''' _atualizarCheckSumDeRegistroPAF supplies their values.
	''' </summary>
	Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
		Dim selectSQL As String = LanContaGerencialConsolidadoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
		Dim selectComando As New SqlCommand(selectSQL, CType(conexao, SqlConnection))

		selectComando.Parameters.Add("@Cd_CentroDeResultado", SqlDbType.Int, 10, "Cd_CentroDeResultado")
		selectComando.Parameters.Add("@Cd_ContaGerencial", SqlDbType.Int, 10, "Cd_ContaGerencial")
		selectComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		selectComando.Parameters.Add("@No_Ano", SqlDbType.Int, 10, "No_Ano")
		selectComando.Parameters.Add("@No_Mes", SqlDbType.Int, 10, "No_Mes")

		Return selectComando
	End Function

	''' <summary>
	''' Wraps the table-wide checksum update text in a command without parameters, since that
	''' statement takes no key.
	''' </summary>
	Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
		Dim selectSQL As String = LanContaGerencialConsolidadoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
		Dim selectComando As New SqlCommand(selectSQL, CType(conexao, SqlConnection))
		Return selectComando
	End Function

#End Region

End Class
