' Runs SQL Server commands that read, insert, update, delete and check fidelity-program parameter
' rows keyed by a user-person code and an administrator-program code. The SQL text comes from
' ParametroProgramaFidelidadeAdministradoraDALSQL; this class only binds values and executes them
' on the connection in BDados.Conexao, which must already be open. Reads bind each key as an Int
' parameter only when it is nonzero. Writes take a command whose parameters a private builder has
' already declared, then fill the values from the BO. Every execution turns a SqlException into an
' ExecuteSqlException that carries the failing command, and rethrows any other exception.
Imports System.Data.Common
Imports System.Data.SqlClient
''' <summary>
''' SQL Server implementation of IParametroProgramaFidelidadeAdministradoraDAL; all members are
''' private and reached only through the interface. The class keeps no state, so every call builds a
''' new command on the caller's connection.
''' </summary>
Public Class ParametroProgramaFidelidadeAdministradoraDALSqlServer

	Implements IParametroProgramaFidelidadeAdministradoraDAL

	''' <summary>
	''' Returns an open reader over the rows that match the given keys. A zero key means that key is
	''' not filtered. The caller owns the reader and must close it, because the connection stays
	''' busy while it is open.
	''' </summary>
	Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProgramaFidelidadeAdministradora As Integer = 0) As System.Data.Common.DbDataReader Implements IParametroProgramaFidelidadeAdministradoraDAL._consultar
		Dim sqlSelect As String = ParametroProgramaFidelidadeAdministradoraDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdProgramaFidelidadeAdministradora)
		Dim cmdSelect As New SqlClient.SqlCommand(sqlSelect, BDados.Conexao)
		' The same two values went to the SQL builder above, so a parameter is added only in the
		' cases where the text expects it. For example, (5, 0) binds only @CdPessoaUsuaria = 5.
		If CdPessoaUsuaria <> 0 Then
			With cmdSelect
				.Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If CdProgramaFidelidadeAdministradora <> 0 Then
			With cmdSelect
				.Parameters.Add("@CdProgramaFidelidadeAdministradora", Data.SqlDbType.Int)
				.Parameters("@CdProgramaFidelidadeAdministradora").Value = CdProgramaFidelidadeAdministradora
			End With
		End If
		' The try block covers only execution; building the SQL and parameters runs outside it, so
		' errors there are not wrapped.
		Try
			Return cmdSelect.ExecuteReader
		Catch sqlException As System.Data.SqlClient.SqlException
			' Wraps the error with a message built from the command and the exception, keeping the
			' original as the inner exception so the SQL error number is not lost.
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmdSelect, sqlException), sqlException)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Binds and executes like _consultar but uses the _obter SQL. The keys are ByRef only by
	''' signature; they are read, never assigned.
	''' </summary>
	Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProgramaFidelidadeAdministradora As Integer) As System.Data.Common.DbDataReader Implements IParametroProgramaFidelidadeAdministradoraDAL._obter
		Dim sqlSelect As String = ParametroProgramaFidelidadeAdministradoraDALSQL._obterSQLSelect(CdPessoaUsuaria, CdProgramaFidelidadeAdministradora)
		Dim cmdSelect As New SqlClient.SqlCommand(sqlSelect, BDados.Conexao)
		If CdPessoaUsuaria <> 0 Then
			With cmdSelect
				.Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If CdProgramaFidelidadeAdministradora <> 0 Then
			With cmdSelect
				.Parameters.Add("@CdProgramaFidelidadeAdministradora", Data.SqlDbType.Int)
				.Parameters("@CdProgramaFidelidadeAdministradora").Value = CdProgramaFidelidadeAdministradora
			End With
		End If
		Try
			Return cmdSelect.ExecuteReader
		Catch sqlException As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmdSelect, sqlException), sqlException)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ParametroProgramaFidelidadeAdministradoraBO As ParametroProgramaFidelidadeAdministradoraBO) Implements IParametroProgramaFidelidadeAdministradoraDAL._incluir
		Dim cmdIncluir As DbCommand = _consultarComandoIncluir(BDados.Conexao)
		With ParametroProgramaFidelidadeAdministradoraBO
		' Zero is treated as "no key", so a BO with CdPessoaUsuaria = 0 writes NULL in that column
		' instead of 0.
		If .CdPessoaUsuaria <> 0 Then
			cmdIncluir.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
		Else : cmdIncluir.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
		End If
		If .CdProgramaFidelidadeAdministradora <> 0 Then
			cmdIncluir.Parameters("@Cd_ProgramaFidelidadeAdministradora").Value = .CdProgramaFidelidadeAdministradora
		Else : cmdIncluir.Parameters("@Cd_ProgramaFidelidadeAdministradora").Value = Convert.DBNull
		End If
		' The flag and number fields are tested with IsDBNull, so only a DBNull value maps to a
		' database null; any other value, including False or 0, is written as it is.
		If IsDBNull(.IcAceitoEmRecebimentoCartaoPOS) = False Then
			cmdIncluir.Parameters("@Ic_AceitoEmRecebimentoCartaoPOS").Value = .IcAceitoEmRecebimentoCartaoPOS
		Else : cmdIncluir.Parameters("@Ic_AceitoEmRecebimentoCartaoPOS").Value = Convert.DBNull
		End If
		If IsDBNull(.IcAceitoEmRecebimentoCartaoTEF) = False Then
			cmdIncluir.Parameters("@Ic_AceitoEmRecebimentoCartaoTEF").Value = .IcAceitoEmRecebimentoCartaoTEF
		Else : cmdIncluir.Parameters("@Ic_AceitoEmRecebimentoCartaoTEF").Value = Convert.DBNull
		End If
		If IsDBNull(.IcAceitoEmRecebimentoCheque) = False Then
			cmdIncluir.Parameters("@Ic_AceitoEmRecebimentoCheque").Value = .IcAceitoEmRecebimentoCheque
		Else : cmdIncluir.Parameters("@Ic_AceitoEmRecebimentoCheque").Value = Convert.DBNull
		End If
		If IsDBNull(.IcAceitoEmRecebimentoDinheiro) = False Then
			cmdIncluir.Parameters("@Ic_AceitoEmRecebimentoDinheiro").Value = .IcAceitoEmRecebimentoDinheiro
		Else : cmdIncluir.Parameters("@Ic_AceitoEmRecebimentoDinheiro").Value = Convert.DBNull
		End If
		If IsDBNull(.NoRegraAcumulo) = False Then
			cmdIncluir.Parameters("@No_RegraAcumulo").Value = .NoRegraAcumulo
		Else : cmdIncluir.Parameters("@No_RegraAcumulo").Value = Convert.DBNull
		End If
		If IsDBNull(.IcSincronizado) = False Then
			cmdIncluir.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
		Else : cmdIncluir.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
		End If
		If IsDBNull(.NoBDFezAtualizacao) = False Then
			cmdIncluir.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
		Else : cmdIncluir.Parameters("@No_BDFezAtualizacao").Value = Convert.DBNull
		End If
		End With
		' ExecuteNonQuery's affected-row count is discarded, so an insert that writes no row
		' raises no error here.
		Try
			cmdIncluir.ExecuteNonQuery()
		Catch sqlException As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmdIncluir, sqlException), sqlException)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Mirrors _incluir with the update command. The keys are bound under the same names, so the
	''' update SQL must use them to pick the row. A zero key becomes NULL and will not match a
	''' stored key.
	''' </summary>
	Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ParametroProgramaFidelidadeAdministradoraBO As ParametroProgramaFidelidadeAdministradoraBO) Implements IParametroProgramaFidelidadeAdministradoraDAL._alterar
		Dim cmdAlterar As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
		With ParametroProgramaFidelidadeAdministradoraBO
		If .CdPessoaUsuaria <> 0 Then
			cmdAlterar.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
		Else : cmdAlterar.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
		End If
		If .CdProgramaFidelidadeAdministradora <> 0 Then
			cmdAlterar.Parameters("@Cd_ProgramaFidelidadeAdministradora").Value = .CdProgramaFidelidadeAdministradora
		Else : cmdAlterar.Parameters("@Cd_ProgramaFidelidadeAdministradora").Value = Convert.DBNull
		End If
		If IsDBNull(.IcAceitoEmRecebimentoCartaoPOS) = False Then
			cmdAlterar.Parameters("@Ic_AceitoEmRecebimentoCartaoPOS").Value = .IcAceitoEmRecebimentoCartaoPOS
		Else : cmdAlterar.Parameters("@Ic_AceitoEmRecebimentoCartaoPOS").Value = Convert.DBNull
		End If
		If IsDBNull(.IcAceitoEmRecebimentoCartaoTEF) = False Then
			cmdAlterar.Parameters("@Ic_AceitoEmRecebimentoCartaoTEF").Value = .IcAceitoEmRecebimentoCartaoTEF
		Else : cmdAlterar.Parameters("@Ic_AceitoEmRecebimentoCartaoTEF").Value = Convert.DBNull
		End If
		If IsDBNull(.IcAceitoEmRecebimentoCheque) = False Then
			cmdAlterar.Parameters("@Ic_AceitoEmRecebimentoCheque").Value = .IcAceitoEmRecebimentoCheque
		Else : cmdAlterar.Parameters("@Ic_AceitoEmRecebimentoCheque").Value = Convert.DBNull
		End If
		If IsDBNull(.IcAceitoEmRecebimentoDinheiro) = False Then
			cmdAlterar.Parameters("@Ic_AceitoEmRecebimentoDinheiro").Value = .IcAceitoEmRecebimentoDinheiro
		Else : cmdAlterar.Parameters("@Ic_AceitoEmRecebimentoDinheiro").Value = Convert.DBNull
		End If
		If IsDBNull(.NoRegraAcumulo) = False Then
			cmdAlterar.Parameters("@No_RegraAcumulo").Value = .NoRegraAcumulo
		Else : cmdAlterar.Parameters("@No_RegraAcumulo").Value = Convert.DBNull
		End If
		If IsDBNull(.IcSincronizado) = False Then
			cmdAlterar.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
		Else : cmdAlterar.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
		End If
		If IsDBNull(.NoBDFezAtualizacao) = False Then
			cmdAlterar.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
		Else : cmdAlterar.Parameters("@No_BDFezAtualizacao").Value = Convert.DBNull
		End If
		End With
		Try
			cmdAlterar.ExecuteNonQuery()
		Catch sqlException As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmdAlterar, sqlException), sqlException)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Deletes the row for both keys. Unlike the writes above, a zero key is sent as the integer 0,
	''' not NULL, so the delete simply matches nothing.
	''' </summary>
	Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProgramaFidelidadeAdministradora As Integer) Implements IParametroProgramaFidelidadeAdministradoraDAL._excluir
		Dim cmdExcluir As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdProgramaFidelidadeAdministradora)
		' The builder only declares the parameters; the values must be set here before execution.
		cmdExcluir.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
		cmdExcluir.Parameters("@Cd_ProgramaFidelidadeAdministradora").Value = CdProgramaFidelidadeAdministradora
		Try
			cmdExcluir.ExecuteNonQuery()
		Catch sqlException As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmdExcluir, sqlException), sqlException)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Reports whether a row exists for the keys, using the same zero-means-unbound rule as the
	''' reads.
	''' </summary>
	Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProgramaFidelidadeAdministradora As Integer) As Boolean Implements IParametroProgramaFidelidadeAdministradoraDAL._existe
		Dim strRetorno As String
		Dim sqlSelect As String = ParametroProgramaFidelidadeAdministradoraDALSQL._existeSQLSelect(CdPessoaUsuaria, CdProgramaFidelidadeAdministradora)
		Dim cmdExistir As New SqlClient.SqlCommand(sqlSelect, BDados.Conexao)
		If CdPessoaUsuaria <> 0 Then
			With cmdExistir
				.Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If CdProgramaFidelidadeAdministradora <> 0 Then
			With cmdExistir
				.Parameters.Add("@CdProgramaFidelidadeAdministradora", Data.SqlDbType.Int)
				.Parameters("@CdProgramaFidelidadeAdministradora").Value = CdProgramaFidelidadeAdministradora
			End With
		End If
		Try
			' ExecuteScalar returns Nothing when the query yields no row. CStr keeps it as
			' Nothing, and VB string equality treats Nothing as equal to String.Empty.
			strRetorno = CStr(cmdExistir.ExecuteScalar)
			' Any non-empty first value counts as found. A scalar of 1 gives "1" and True; no row
			' gives False.
			If Not (strRetorno = String.Empty) Then
				Return True
			Else
				Return False
			End If
		Catch sqlException As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmdExistir, sqlException), sqlException)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Returns the integer produced by the identifier query, which takes no parameters, so the
	''' result depends only on the table's current data.
	''' </summary>
	Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IParametroProgramaFidelidadeAdministradoraDAL._consultarIdentificador
		Dim sqlSelectIdentificador As String = ParametroProgramaFidelidadeAdministradoraDALSQL._consultarSQLSelectIdentificador()
		Dim cmdSelectIdentificador As New SqlClient.SqlCommand(sqlSelectIdentificador, BDados.Conexao)
		Try
			' CInt converts the first column of the first row; a value that cannot be read as an
			' integer raises an exception that is rethrown, not wrapped.
			Return CInt(cmdSelectIdentificador.ExecuteScalar)
		Catch sqlException As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmdSelectIdentificador, sqlException), sqlException)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Returns the checksum value for the keys, or 0 when the query yields a database null.
	''' </summary>
	Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProgramaFidelidadeAdministradora As Integer) As Integer Implements IParametroProgramaFidelidadeAdministradoraDAL._obterNoCheckSum
		Dim sqlSelect As String = ParametroProgramaFidelidadeAdministradoraDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdProgramaFidelidadeAdministradora)
		Dim cmdSelect As New SqlClient.SqlCommand(sqlSelect, BDados.Conexao)
		If CdPessoaUsuaria <> 0 Then
			With cmdSelect
				.Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If CdProgramaFidelidadeAdministradora <> 0 Then
			With cmdSelect
				.Parameters.Add("@CdProgramaFidelidadeAdministradora", Data.SqlDbType.Int)
				.Parameters("@CdProgramaFidelidadeAdministradora").Value = CdProgramaFidelidadeAdministradora
			End With
		End If
		Try
			' The scalar is tested for DBNull first, because CInt cannot convert DBNull. Only a
			' non-null value reaches the conversion.
			If IsDBNull(cmdSelect.ExecuteScalar) Then
				Return 0
			Else
				Return CInt(cmdSelect.ExecuteScalar)
			End If
		Catch sqlException As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmdSelect, sqlException), sqlException)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Returns the accumulation-rule number for the keys. Unlike the other reads, these keys are
	''' ByVal and the SQL text is built without them, so the query must accept whichever parameters
	''' are bound.
	''' </summary>
	Private Function _consultarRegraAcumulo(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdProgramaFidelidadeAdministradora As Integer) As Integer Implements IParametroProgramaFidelidadeAdministradoraDAL._consultarRegraAcumulo
		' The same text is used whether one or both keys are zero; if the text names a parameter
		' that was skipped here, SQL Server reports it as undeclared.
		Dim sqlSelect As String = ParametroProgramaFidelidadeAdministradoraDALSQL._consultarRegraAcumuloSQL()
		Dim cmdSelect As New SqlClient.SqlCommand(sqlSelect, BDados.Conexao)
		If CdPessoaUsuaria <> 0 Then
			With cmdSelect
				.Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If CdProgramaFidelidadeAdministradora <> 0 Then
			With cmdSelect
				.Parameters.Add("@CdProgramaFidelidadeAdministradora", Data.SqlDbType.Int)
				.Parameters("@CdProgramaFidelidadeAdministradora").Value = CdProgramaFidelidadeAdministradora
			End With
		End If
		Try
			' CInt of the first column; when no row comes back, VB converts Nothing to 0.
			Return CInt(cmdSelect.ExecuteScalar)
		Catch sqlException As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmdSelect, sqlException), sqlException)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Builds the insert command with every column parameter declared and no values set; the caller
	''' must fill each one. The fourth argument maps each parameter to a source column of the same
	''' name.
	''' </summary>
	Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
		Dim sqlInsert As String = ParametroProgramaFidelidadeAdministradoraDALSQL._consultarSQLInsert()
		Dim cmdInsert As New SqlClient.SqlCommand(sqlInsert, conexao)
		' Int parameters get size 10 and Bit parameters size 6; for these fixed-length types the
		' size does not change the value sent.
		cmdInsert.Parameters.Add("@Cd_PessoaUsuaria", Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		cmdInsert.Parameters.Add("@Cd_ProgramaFidelidadeAdministradora", Data.SqlDbType.Int, 10, "Cd_ProgramaFidelidadeAdministradora")
		cmdInsert.Parameters.Add("@Ic_AceitoEmRecebimentoCartaoPOS", Data.SqlDbType.Bit, 6, "Ic_AceitoEmRecebimentoCartaoPOS")
		cmdInsert.Parameters.Add("@Ic_AceitoEmRecebimentoCartaoTEF", Data.SqlDbType.Bit, 6, "Ic_AceitoEmRecebimentoCartaoTEF")
		cmdInsert.Parameters.Add("@Ic_AceitoEmRecebimentoCheque", Data.SqlDbType.Bit, 6, "Ic_AceitoEmRecebimentoCheque")
		cmdInsert.Parameters.Add("@Ic_AceitoEmRecebimentoDinheiro", Data.SqlDbType.Bit, 6, "Ic_AceitoEmRecebimentoDinheiro")
		cmdInsert.Parameters.Add("@No_RegraAcumulo", Data.SqlDbType.Int, 10, "No_RegraAcumulo")
		cmdInsert.Parameters.Add("@Ic_Sincronizado", Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
		cmdInsert.Parameters.Add("@No_BDFezAtualizacao", Data.SqlDbType.Int, 10, "No_BDFezAtualizacao")
		Return cmdInsert
	End Function

	''' <summary>
	''' Same layout as the insert builder, but over the update SQL; _alterar relies on every name
	''' declared here existing in that text.
	''' </summary>
	Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
		Dim sqlUpdate As String = ParametroProgramaFidelidadeAdministradoraDALSQL._consultarSQLUpdate()
		Dim cmdUpdate As New SqlClient.SqlCommand(sqlUpdate, conexao)
		cmdUpdate.Parameters.Add("@Cd_PessoaUsuaria", Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		cmdUpdate.Parameters.Add("@Cd_ProgramaFidelidadeAdministradora", Data.SqlDbType.Int, 10, "Cd_ProgramaFidelidadeAdministradora")
		cmdUpdate.Parameters.Add("@Ic_AceitoEmRecebimentoCartaoPOS", Data.SqlDbType.Bit, 6, "Ic_AceitoEmRecebimentoCartaoPOS")
		cmdUpdate.Parameters.Add("@Ic_AceitoEmRecebimentoCartaoTEF", Data.SqlDbType.Bit, 6, "Ic_AceitoEmRecebimentoCartaoTEF")
		cmdUpdate.Parameters.Add("@Ic_AceitoEmRecebimentoCheque", Data.SqlDbType.Bit, 6, "Ic_AceitoEmRecebimentoCheque")
		cmdUpdate.Parameters.Add("@Ic_AceitoEmRecebimentoDinheiro", Data.SqlDbType.Bit, 6, "Ic_AceitoEmRecebimentoDinheiro")
		cmdUpdate.Parameters.Add("@No_RegraAcumulo", Data.SqlDbType.Int, 10, "No_RegraAcumulo")
		cmdUpdate.Parameters.Add("@Ic_Sincronizado", Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
		cmdUpdate.Parameters.Add("@No_BDFezAtualizacao", Data.SqlDbType.Int, 10, "No_BDFezAtualizacao")
		Return cmdUpdate
	End Function

	''' <summary>
	''' Declares only the two key parameters for the delete SQL. The key arguments are accepted but
	''' not used, and _excluir sets the values after this returns.
	''' </summary>
	Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdProgramaFidelidadeAdministradora As Integer) As DbCommand
		Dim sqlDelete As String = ParametroProgramaFidelidadeAdministradoraDALSQL._consultarSQLDelete()
		Dim cmdDelete As New SqlClient.SqlCommand(sqlDelete, conexao)
		cmdDelete.Parameters.Add("@Cd_PessoaUsuaria", Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		cmdDelete.Parameters.Add("@Cd_ProgramaFidelidadeAdministradora", Data.SqlDbType.Int, 10, "Cd_ProgramaFidelidadeAdministradora")
		Return cmdDelete
	End Function

End Class
