' Implements the SQL Server data access for the link between clients, users and card types:
' reading, inserting, updating, deleting, existence checks and checksum upkeep. Each public
' operation takes SQL text from TipoCartaoClienteDALSQL, builds a SqlCommand on the connection
' held by BancoDeDados, binds its parameters and executes it. Insert, update, delete and the
' per-record checksum update get prebuilt commands from private factory functions, then fill the
' parameter values from the business object. Every SqlException is wrapped in ExecuteSqlException
' together with a text that ParaString.MergeSqlEParametro builds from the command and the error,
' and other exceptions are thrown again. The class opens no connection and starts no transaction:
' BDados.Conexao must already be open.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Its members are private and reachable only through ITipoCartaoClienteDAL, so callers must hold
''' the interface type.
''' </summary>
Public Class TipoCartaoClienteDALSqlServer
	Implements ITipoCartaoClienteDAL
#Region "SELECT"
	''' <summary>
	''' Returns an open SqlDataReader, which keeps the connection busy until the caller closes it.
	''' The 0 default asks for the unfiltered form of the query.
	''' </summary>
	Private Function _consultar(ByRef BDados As BancoDeDados,
	Optional ByVal CdTipoCartao As System.Int32 = 0) As System.Data.Common.DbDataReader Implements ITipoCartaoClienteDAL._consultar
		Dim sql As String = TipoCartaoClienteDALSQL._consultarSQLSelect(CdTipoCartao)

		Dim comando As New SqlCommand(sql, BDados.Conexao)
		' Comparing an Int32 with Nothing compares it with 0, so a code of 0 binds no
		' @CdTipoCartao. The SQL text is built from the same value, so that text and the parameter
		' must stay in step.
		If (CdTipoCartao <> Nothing) Then
			With comando
				.Parameters.Add("@CdTipoCartao", SqlDbType.Int)
				.Parameters("@CdTipoCartao").Value = CdTipoCartao
			End With
		End If

		Dim Dr As SqlDataReader
		Try
			' The reader is returned without being closed or disposed, so closing it is the
			' caller's job.
			Dr = comando.ExecuteReader()
			Return Dr
		Catch sExeption As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, sExeption), sExeption)
		Catch ex As System.Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Reads a single card type. A code of 0 binds no parameter, exactly as in _consultar.
	''' </summary>
	Private Function _obter(ByRef BDados As BancoDeDados,
	ByRef CdTipoCartao As System.Int32) As System.Data.Common.DbDataReader Implements ITipoCartaoClienteDAL._obter
		Dim sql As String = TipoCartaoClienteDALSQL._obterSQLSelect(CdTipoCartao)

		Dim comando As New SqlCommand(sql, BDados.Conexao)
		If (CdTipoCartao <> Nothing) Then
			With comando
				.Parameters.Add("@CdTipoCartao", SqlDbType.Int)
				.Parameters("@CdTipoCartao").Value = CdTipoCartao
			End With
		End If

		Dim Dr As SqlDataReader
		Try
			Dr = comando.ExecuteReader()
			Return Dr
		Catch sExeption As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, sExeption), sExeption)
		Catch ex As System.Exception
			Throw ex
		End Try
	End Function
#End Region

#Region "INSERT"
	''' <summary>
	''' The business object passes through each numeric code first, then through each field tested
	''' with IsDBNull, and all six values go into one INSERT.
	''' </summary>
	Private Sub _incluir(ByRef BDados As BancoDeDados,
	ByRef TipoCartaoClienteBO As TipoCartaoClienteBO) Implements ITipoCartaoClienteDAL._incluir

		' The command comes with all six parameters declared, so the assignments below only set
		' their values and never add any.
		Dim comando As Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

		With TipoCartaoClienteBO
			' A numeric code equal to its type's default (0) is stored as database NULL. A real
			' code of 0 therefore can't be saved through this path.
			If (.CdCliente <> Nothing) Then
				comando.Parameters("@Cd_Cliente").Value = .CdCliente
			Else
				comando.Parameters("@Cd_Cliente").Value = Convert.DBNull
			End If
			If (.CdPessoaUsuaria <> Nothing) Then
				comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
			End If
			If (.CdTipoCartao <> Nothing) Then
				comando.Parameters("@Cd_TipoCartao").Value = .CdTipoCartao
			Else
				comando.Parameters("@Cd_TipoCartao").Value = Convert.DBNull
			End If
			' These three fields become NULL only when the property itself holds DBNull. A 0 or
			' False is sent as it is.
			If Not IsDBNull(.IcSincronizado) Then
				comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			End If
			If Not IsDBNull(.NoEstabelecimento) Then
				comando.Parameters("@No_Estabelecimento").Value = .NoEstabelecimento
			Else
				comando.Parameters("@No_Estabelecimento").Value = Convert.DBNull
			End If
			If Not IsDBNull(.NoProcedimentoAutorizacao) Then
				comando.Parameters("@No_ProcedimentoAutorizacao").Value = .NoProcedimentoAutorizacao
			Else
				comando.Parameters("@No_ProcedimentoAutorizacao").Value = Convert.DBNull
			End If
		End With

		' The wrapped exception carries the command together with its parameter values, which
		' makes the failing INSERT visible in logs.
		Try
			comando.ExecuteNonQuery()
		Catch sExeption As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, sExeption), sExeption)
		Catch ex As System.Exception
			Throw ex
		End Try
	End Sub
#End Region

#Region "UPDATE"
	''' <summary>
	''' Binds values by the same rules as _incluir. The row to change is picked by whatever key the
	''' UPDATE text from TipoCartaoClienteDALSQL uses.
	''' </summary>
	Private Sub _alterar(ByRef BDados As BancoDeDados,
	ByRef TipoCartaoClienteBO As TipoCartaoClienteBO) Implements ITipoCartaoClienteDAL._alterar

		' This factory declares the same six parameters as the insert factory, so any change to
		' the column list must be made in both.
		Dim comando As Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

		With TipoCartaoClienteBO
			If (.CdCliente <> Nothing) Then
				comando.Parameters("@Cd_Cliente").Value = .CdCliente
			Else
				comando.Parameters("@Cd_Cliente").Value = Convert.DBNull
			End If
			If (.CdPessoaUsuaria <> Nothing) Then
				comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
			End If
			If (.CdTipoCartao <> Nothing) Then
				comando.Parameters("@Cd_TipoCartao").Value = .CdTipoCartao
			Else
				comando.Parameters("@Cd_TipoCartao").Value = Convert.DBNull
			End If
			If Not IsDBNull(.IcSincronizado) Then
				comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			End If
			If Not IsDBNull(.NoEstabelecimento) Then
				comando.Parameters("@No_Estabelecimento").Value = .NoEstabelecimento
			Else
				comando.Parameters("@No_Estabelecimento").Value = Convert.DBNull
			End If
			If Not IsDBNull(.NoProcedimentoAutorizacao) Then
				comando.Parameters("@No_ProcedimentoAutorizacao").Value = .NoProcedimentoAutorizacao
			Else
				comando.Parameters("@No_ProcedimentoAutorizacao").Value = Convert.DBNull
			End If
		End With

		Try
			comando.ExecuteNonQuery()
		Catch sExeption As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, sExeption), sExeption)
		Catch ex As System.Exception
			Throw ex
		End Try
	End Sub
#End Region

#Region "DELETE"
	''' <summary>
	''' Deletes by card type code. The code is bound as it stands, so 0 is sent as 0 and not as
	''' NULL.
	''' </summary>
	Private Sub _excluir(ByRef BDados As BancoDeDados,
	ByRef CdTipoCartao As System.Int32) Implements ITipoCartaoClienteDAL._excluir
		Dim comando As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdTipoCartao)

		' The parameter is declared inside _consultarComandoExcluir, and its value is assigned
		' only here.
		comando.Parameters("@Cd_TipoCartao").Value = CdTipoCartao


		Try
			comando.ExecuteNonQuery()
		Catch sExeption As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, sExeption), sExeption)
		Catch ex As System.Exception
			Throw ex
		End Try
	End Sub
#End Region

#Region "EXISTE"
	''' <summary>
	''' Returns True when the query yields a non-empty scalar.
	''' </summary>
	Private Function _existe(ByRef BDados As BancoDeDados,
	ByRef CdTipoCartao As System.Int32) As Boolean Implements ITipoCartaoClienteDAL._existe
		Dim sql As String = TipoCartaoClienteDALSQL._existeSQLSelect(CdTipoCartao)

		Dim comando As New SqlCommand(sql, BDados.Conexao)

		Dim strExiste As String
		If (CdTipoCartao <> Nothing) Then
			With comando
				.Parameters.Add("@CdTipoCartao", SqlDbType.Int)
				.Parameters("@CdTipoCartao").Value = CdTipoCartao
			End With
		End If

		Try
			' With no rows ExecuteScalar returns Nothing. Visual Basic treats Nothing as equal to
			' String.Empty, so that case gives False.
			strExiste = CStr(comando.ExecuteScalar())
			If strExiste <> String.Empty Then
				Return True
			Else
				Return False
			End If
		Catch sExeption As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, sExeption), sExeption)
		Catch ex As System.Exception
			Throw ex
		End Try
	End Function
#End Region

#Region "CONSULTAR IDENTIFICADOR"
	''' <summary>
	''' Runs a parameterless query and converts its scalar to Integer with CInt.
	''' </summary>
	Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITipoCartaoClienteDAL._consultarIdentificador

		Dim sql As String = TipoCartaoClienteDALSQL._consultarSQLSelectIdentificador()

		Dim comando As New SqlCommand(sql, BDados.Conexao)

		Try
			Return CInt(comando.ExecuteScalar())
		Catch sExeption As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, sExeption), sExeption)
		Catch ex As System.Exception
			Throw ex
		End Try

	End Function
#End Region

#Region "NO_CHECKSUM"
	''' <summary>
	''' Returns the stored checksum for one card type, or 0 when there is none.
	''' </summary>
	Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
	ByRef CdTipoCartao As System.Int32) As Integer Implements ITipoCartaoClienteDAL._obterNoCheckSum
		Dim sql As String = TipoCartaoClienteDALSQL._obterNoCheckSumSQLSelect(CdTipoCartao)

		Dim comando As New SqlCommand(sql, BDados.Conexao)

		If (CdTipoCartao <> Nothing) Then
			With comando
				.Parameters.Add("@CdTipoCartao", SqlDbType.Int)
				.Parameters("@CdTipoCartao").Value = CdTipoCartao
			End With
		End If


		Try
			' The query runs once to test for DBNull and a second time to read the value.
			' Returning Nothing from an Integer function yields 0. A missing row also ends as 0,
			' because CInt(Nothing) is 0.
			If IsDBNull(comando.ExecuteScalar()) Then
				Return Nothing
			Else
				Return CInt(comando.ExecuteScalar())
			End If
		Catch sExeption As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, sExeption), sExeption)
		Catch ex As System.Exception
			Throw ex
		End Try

	End Function
#End Region

#Region "ATUALIZAR CHECKSUM PAF"
	Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
	ByRef TipoCartaoClienteBO As TipoCartaoClienteBO) Implements ITipoCartaoClienteDAL._atualizarCheckSumDeRegistroPAF

		Dim comando As Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

		With TipoCartaoClienteBO
			If (.CdTipoCartao <> Nothing) Then
				comando.Parameters("@Cd_TipoCartao").Value = .CdTipoCartao
			Else
				comando.Parameters("@Cd_TipoCartao").Value = Convert.DBNull
			End If
		End With

		Try
			comando.ExecuteNonQuery()
		Catch sExeption As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, sExeption), sExeption)
		Catch ex As System.Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Refreshes the checksum kept for the whole table. It takes no parameters.
	''' </summary>
	Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ITipoCartaoClienteDAL._atualizarCheckSumDeTabelaPAF

		Dim comando As Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

		Try
			comando.ExecuteNonQuery()
		Catch sExeption As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, sExeption), sExeption)
		Catch ex As System.Exception
			Throw ex
		End Try
	End Sub
#End Region

#Region "VALIDAR CHECKSUM PAF"
	''' <summary>
	''' The table counts as valid only when the query's scalar equals 0. Any other number, for
	''' example 3, returns False.
	''' </summary>
	Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ITipoCartaoClienteDAL._validarCheckSumDeTabelaPAF

		Dim sql As String = TipoCartaoClienteDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
		Dim comando As New SqlCommand(sql, BDados.Conexao)
		Dim blnValido As Boolean = False

		Try
			' The comparison of the Object result with 0 relies on late binding, so this line
			' needs Option Strict Off.
			If comando.ExecuteScalar() = 0 Then
				blnValido = True
			End If
			Return blnValido
		Catch sExeption As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, sExeption), sExeption)
		Catch ex As System.Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Checks a single record's checksum. A scalar of 0 means valid, as in
	''' _validarCheckSumDeTabelaPAF.
	''' </summary>
	Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
	ByRef TipoCartaoClienteBO As TipoCartaoClienteBO) As Boolean Implements ITipoCartaoClienteDAL._validarCheckSumDeRegistroPAF

		Dim sql As String = TipoCartaoClienteDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
		Dim comando As New SqlCommand(sql, BDados.Conexao)
		Dim blnValido As Boolean

		' The fourth argument of Add is only a source-column name for data adapters. Execution
		' binds by the parameter name alone.
		comando.Parameters.Add("@Cd_TipoCartao", SqlDbType.Int, 10, "Cd_TipoCartao")

		With TipoCartaoClienteBO
			If (.CdTipoCartao <> Nothing) Then
				comando.Parameters("@Cd_TipoCartao").Value = .CdTipoCartao
			Else
				comando.Parameters("@Cd_TipoCartao").Value = Convert.DBNull
			End If
		End With

		Try
			If comando.ExecuteScalar() = 0 Then
				blnValido = True
			End If
			Return blnValido
		Catch sExeption As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, sExeption), sExeption)
		Catch ex As System.Exception
			Throw ex
		End Try
	End Function
#End Region

#Region "Consulta de comando para inserção"
	''' <summary>
	''' Declares the INSERT parameters without values. _incluir assigns them, so the names here must
	''' match both the SQL text and _incluir.
	''' </summary>
	Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

		Dim sql As String = TipoCartaoClienteDALSQL._consultarSQLInsert()
		Dim comando As New SqlCommand(sql, DirectCast(conexao, SqlConnection))
		comando.Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
		comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		comando.Parameters.Add("@Cd_TipoCartao", SqlDbType.Int, 10, "Cd_TipoCartao")
		' Only this parameter is typed Bit. The two No_ fields are declared as Int, so their
		' properties must convert to integers.
		comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
		comando.Parameters.Add("@No_Estabelecimento", SqlDbType.Int, 10, "No_Estabelecimento")
		comando.Parameters.Add("@No_ProcedimentoAutorizacao", SqlDbType.Int, 10, "No_ProcedimentoAutorizacao")

		Return comando
	End Function
#End Region

#Region "Consulta de comando para alteração"
	''' <summary>
	''' Declares the UPDATE parameters with the same names and types as the insert factory, to be
	''' filled in by _alterar.
	''' </summary>
	Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

		Dim sql As String = TipoCartaoClienteDALSQL._consultarSQLUpdate()
		Dim comando As New SqlCommand(sql, DirectCast(conexao, SqlConnection))
		comando.Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
		comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		comando.Parameters.Add("@Cd_TipoCartao", SqlDbType.Int, 10, "Cd_TipoCartao")
		comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
		comando.Parameters.Add("@No_Estabelecimento", SqlDbType.Int, 10, "No_Estabelecimento")
		comando.Parameters.Add("@No_ProcedimentoAutorizacao", SqlDbType.Int, 10, "No_ProcedimentoAutorizacao")


		Return comando
	End Function
#End Region

#Region "Consulta de comando para exclusão"
	Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdTipoCartao As System.Int32) As System.Data.Common.DbCommand

		Dim sql As String = TipoCartaoClienteDALSQL._consultarSQLDelete()

		Dim comando As New SqlCommand(sql, DirectCast(conexao, SqlConnection))

		comando.Parameters.Add("@Cd_TipoCartao", SqlDbType.Int, 10, "Cd_TipoCartao")

		Return comando
	End Function
#End Region

#Region "CheckSumDeRegistroPAF"
	Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand

		Dim sql As String = TipoCartaoClienteDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
		Dim comando As New SqlCommand(sql, DirectCast(conexao, SqlConnection))

		comando.Parameters.Add("@Cd_TipoCartao", SqlDbType.Int, 10, "Cd_TipoCartao")

		Return comando
	End Function
#End Region

#Region "CheckSumDeTabelaPAF"
	''' <summary>
	''' Builds the table-wide checksum update. It has no parameters, so the command can run as soon
	''' as it is returned.
	''' </summary>
	Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

		Dim sql As String = TipoCartaoClienteDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
		Dim comando As New SqlCommand(sql, DirectCast(conexao, SqlConnection))

		Return comando
	End Function
#End Region

End Class
