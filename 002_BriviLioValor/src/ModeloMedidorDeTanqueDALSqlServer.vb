' Reads, inserts, updates, deletes and checks ModeloMedidorDeTanque rows in SQL Server, and
' updates and validates their PAF checksums for each record and for the whole table. Each member
' borrows the caller's connection from BancoDeDados.Conexao and casts it to SqlConnection. It
' takes its SQL text from ModeloMedidorDeTanqueDalSql, binds parameters and executes. No method
' here opens, closes or disposes that connection, so it must already be open when any method is
' called. The private helpers at the end only declare the parameters of the insert, update, delete
' and checksum commands. The interface methods then fill the values and run the command, turning
' every SqlException into an ExecuteSqlException.
#Region "Imports"

Imports System.Data.Common
Imports System.Data.SqlClient

Imports BriviLio.Valor.Comum.Conversor
#End Region

''' <summary>
''' Each interface member is implemented by a Private method, so callers reach them only through an
''' IModeloMedidorDeTanqueDAL reference.
''' </summary>
Public Class ModeloMedidorDeTanqueDALSqlServer
	Implements IModeloMedidorDeTanqueDAL

	''' <summary>
	''' Returns the live reader on the caller's connection. The caller must read and close it before
	''' that connection runs another command, unless multiple active result sets are enabled on it.
	''' </summary>
	Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdModeloMedidorDeTanque As Integer = 0) As System.Data.Common.DbDataReader Implements IModeloMedidorDeTanqueDAL._consultar
		Dim _sql As String
		_sql = ModeloMedidorDeTanqueDalSql._consultarSQLSelect(CdModeloMedidorDeTanque)
		Dim _dbCommand As New SqlCommand(_sql, DirectCast(BDados.Conexao, SqlConnection))
		' For an Integer, comparing with Nothing means comparing with 0, so the parameter is bound
		' only for a non-zero code. For example, 7 binds 7, while the default 0 binds nothing and
		' the text from _consultarSQLSelect(0) runs as it is.
		If Not (CdModeloMedidorDeTanque = Nothing) Then
			With _dbCommand
				.Parameters.Add("@CdModeloMedidorDeTanque", SqlDbType.Int)
				.Parameters("@CdModeloMedidorDeTanque").Value = CdModeloMedidorDeTanque
			End With
		End If
		Try
			Return _dbCommand.ExecuteReader
		Catch exc As System.Data.SqlClient.SqlException
			' SQL errors are rethrown as ExecuteSqlException, with a message built by
			' ParaString.MergeSqlEParametro from the command and the error, and with the original
			' as the inner exception.
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_dbCommand, exc), exc)
		Catch exc As Exception
			Throw exc
		End Try
	End Function

	Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdModeloMedidorDeTanque As Integer) As System.Data.Common.DbDataReader Implements IModeloMedidorDeTanqueDAL._obter
		Dim _sql As String
		_sql = ModeloMedidorDeTanqueDalSql._obterSQLSelect(CdModeloMedidorDeTanque)
		Dim _dbCommand As New SqlCommand(_sql, DirectCast(BDados.Conexao, SqlConnection))
		If Not (CdModeloMedidorDeTanque = Nothing) Then
			With _dbCommand
				.Parameters.Add("@CdModeloMedidorDeTanque", SqlDbType.Int)
				.Parameters("@CdModeloMedidorDeTanque").Value = CdModeloMedidorDeTanque
			End With
		End If
		Try
			Return _dbCommand.ExecuteReader
		Catch exc As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_dbCommand, exc), exc)
		Catch exc As Exception
			Throw exc
		End Try
	End Function

	Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ModeloMedidorDeTanqueBO As ModeloMedidorDeTanqueBO) Implements IModeloMedidorDeTanqueDAL._incluir
		Dim _dbCommand As DbCommand

		' The helper declares the three parameters with their types and sizes, and the code below
		' only sets their values, using the names declared there.
		_dbCommand = _consultarComandoIncluir(BDados.Conexao)
		With ModeloMedidorDeTanqueBO
			' A code of 0 is sent as DBNull rather than 0, so the insert receives NULL for the
			' key. A description of Nothing likewise becomes NULL.
			If Not .CdModeloMedidorDeTanque = Nothing Then
				_dbCommand.Parameters("@Cd_ModeloMedidorDeTanque").Value = .CdModeloMedidorDeTanque
			Else
				_dbCommand.Parameters("@Cd_ModeloMedidorDeTanque").Value = Convert.DBNull
			End If
			If Not .DsModeloMedidorDeTanque Is Nothing Then
				_dbCommand.Parameters("@Ds_ModeloMedidorDeTanque").Value = .DsModeloMedidorDeTanque
			Else
				_dbCommand.Parameters("@Ds_ModeloMedidorDeTanque").Value = Convert.DBNull
			End If
			' IsDBNull is true only for DBNull.Value, so every other IcSincronizado value is
			' assigned unchanged.
			If Not IsDBNull(.IcSincronizado) Then
				_dbCommand.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				_dbCommand.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			End If
		End With

		Try
			_dbCommand.ExecuteNonQuery()
		Catch exc As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_dbCommand, exc), exc)
		Catch exc As Exception
			Throw exc
		End Try
	End Sub

	Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ModeloMedidorDeTanqueBO As ModeloMedidorDeTanqueBO) Implements IModeloMedidorDeTanqueDAL._alterar
		Dim _dbCommand As DbCommand

		' Binds values exactly as _incluir does, but on the update text, so a zero code is sent as
		' NULL here too.
		_dbCommand = _consultarComandoAtualizar(BDados.Conexao)
		With ModeloMedidorDeTanqueBO
			If Not .CdModeloMedidorDeTanque = Nothing Then
				_dbCommand.Parameters("@Cd_ModeloMedidorDeTanque").Value = .CdModeloMedidorDeTanque
			Else
				_dbCommand.Parameters("@Cd_ModeloMedidorDeTanque").Value = Convert.DBNull
			End If
			If Not .DsModeloMedidorDeTanque Is Nothing Then
				_dbCommand.Parameters("@Ds_ModeloMedidorDeTanque").Value = .DsModeloMedidorDeTanque
			Else
				_dbCommand.Parameters("@Ds_ModeloMedidorDeTanque").Value = Convert.DBNull
			End If
			If Not IsDBNull(.IcSincronizado) Then
				_dbCommand.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				_dbCommand.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			End If
		End With

		Try
			_dbCommand.ExecuteNonQuery()
		Catch exc As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_dbCommand, exc), exc)
		Catch exc As Exception
			Throw exc
		End Try
	End Sub


	Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdModeloMedidorDeTanque As Integer) Implements IModeloMedidorDeTanqueDAL._excluir
		Dim _dbCommand As DbCommand
		_dbCommand = _consultarComandoExcluir(BDados.Conexao, CdModeloMedidorDeTanque)
		' Unlike _incluir and _alterar, there is no zero check here, so a code of 0 is sent as the
		' integer 0, not as DBNull.
		_dbCommand.Parameters("@Cd_ModeloMedidorDeTanque").Value = CdModeloMedidorDeTanque
		Try
			_dbCommand.ExecuteNonQuery()
		Catch exc As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_dbCommand, exc), exc)
		Catch exc As Exception
			Throw exc
		End Try
	End Sub

	Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdModeloMedidorDeTanque As Integer) As Boolean Implements IModeloMedidorDeTanqueDAL._existe

		Dim _sql As String
		' Uses the same zero guard as _consultar: the parameter is bound only when the code is not
		' 0.
		_sql = ModeloMedidorDeTanqueDalSql._existeSQLSelect(CdModeloMedidorDeTanque)
		Dim _dbCommand As New SqlCommand(_sql, DirectCast(BDados.Conexao, SqlConnection))
		If Not (CdModeloMedidorDeTanque = Nothing) Then
			With _dbCommand
				.Parameters.Add("@CdModeloMedidorDeTanque", SqlDbType.Int)
				.Parameters("@CdModeloMedidorDeTanque").Value = CdModeloMedidorDeTanque
			End With
		End If
		Try
			Dim strValorRetornado As String
			' ExecuteScalar returns the first column of the first row, or Nothing when there is no
			' row, and the result is converted to String.
			strValorRetornado = _dbCommand.ExecuteScalar
			' A String of Nothing compares equal to String.Empty in Visual Basic. So when no row
			' is found the method returns False, and a row whose first column is 5 gives "5" and
			' returns True.
			If Not (strValorRetornado = String.Empty) Then
				Return True
			Else
				Return False
			End If
		Catch exc As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_dbCommand, exc), exc)
		Catch exc As Exception
			Throw exc
		End Try
	End Function

	Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IModeloMedidorDeTanqueDAL._consultarIdentificador
		Dim _dbCommand As SqlCommand
		Dim _sql As String

		_sql = ModeloMedidorDeTanqueDalSql._consultarSQLSelectIdentificador()
		_dbCommand = New _
			SqlCommand(_sql, DirectCast(BDados.Conexao, SqlConnection))
		Try
			' The scalar is converted implicitly to Integer on return, so the SQL must yield a
			' value that converts to Integer.
			Return _dbCommand.ExecuteScalar
		Catch exc As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_dbCommand, exc), exc)
		Catch exc As Exception
			Throw exc
		End Try

	End Function

	Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdModeloMedidorDeTanque As Integer) As Integer Implements IModeloMedidorDeTanqueDAL._obterNoCheckSum
		Dim _dbCommand As SqlCommand
		Dim _sql As String

		_sql = ModeloMedidorDeTanqueDalSql._obterNoCheckSumSQLSelect(CdModeloMedidorDeTanque)
		_dbCommand = New _
			SqlCommand(_sql, DirectCast(BDados.Conexao, SqlConnection))
		' As elsewhere, a code of 0 leaves the parameter unbound.
		If Not CdModeloMedidorDeTanque = Nothing Then
			With _dbCommand
				.Parameters.Add("@CdModeloMedidorDeTanque", SqlDbType.Int)
				.Parameters("@CdModeloMedidorDeTanque").Value = CdModeloMedidorDeTanque
			End With
		End If
		Try
			' The query runs twice: once for the DBNull test and once for the value returned.
			' DBNull gives 0, and so does a missing row, because Nothing converts to Integer as 0.
			If IsDBNull(_dbCommand.ExecuteScalar) Then
				Return 0
			Else
				Return _dbCommand.ExecuteScalar
			End If
		Catch exc As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_dbCommand, exc), exc)
		Catch exc As Exception
			Throw exc
		End Try
	End Function

	''' <summary>
	''' Only the key is bound. A code of 0 becomes DBNull, as in _incluir.
	''' </summary>
	Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ModeloMedidorDeTanqueBO As ModeloMedidorDeTanqueBO) Implements IModeloMedidorDeTanqueDAL._atualizarCheckSumDeRegistroPAF
		Dim _dbCommand As DbCommand
		_dbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
		With ModeloMedidorDeTanqueBO
			If Not .CdModeloMedidorDeTanque = Nothing Then
				_dbCommand.Parameters("@Cd_ModeloMedidorDeTanque").Value = .CdModeloMedidorDeTanque
			Else
				_dbCommand.Parameters("@Cd_ModeloMedidorDeTanque").Value = Convert.DBNull
			End If
		End With
		Try
			_dbCommand.ExecuteNonQuery()
		Catch exc As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_dbCommand, exc), exc)
		Catch exc As Exception
			Throw exc
		End Try
	End Sub

	Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IModeloMedidorDeTanqueDAL._atualizarCheckSumDeTabelaPAF
		Dim _dbCommand As DbCommand
		' This command has no parameters, so the statement from
		' _selectUpDateCheckSumDeTabelaPAFSQL runs over the whole table.
		_dbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
		Try
			_dbCommand.ExecuteNonQuery()
		Catch exc As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_dbCommand, exc), exc)
		Catch exc As Exception
			Throw exc
		End Try
	End Sub

	Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IModeloMedidorDeTanqueDAL._validarCheckSumDeTabelaPAF
		Dim _dbCommand As SqlCommand
		Dim _sql As String
		Dim _retorno As Boolean = False
		_sql = ModeloMedidorDeTanqueDalSql._selectValidarCheckSumDeTabelaPAFSQL
		_dbCommand = New _
			SqlCommand(_sql, DirectCast(BDados.Conexao, SqlConnection))
		Try
			' Validation succeeds only when the scalar equals 0. For example, 0 returns True and 2
			' returns False.
			If _dbCommand.ExecuteScalar = 0 Then
				_retorno = True
			End If
			Return _retorno
		Catch exc As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_dbCommand, exc), exc)
		Catch exc As Exception
			Throw exc
		End Try
	End Function

	Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ModeloMedidorDeTanqueBO As ModeloMedidorDeTanqueBO) As Boolean Implements IModeloMedidorDeTanqueDAL._validarCheckSumDeRegistroPAF
		Dim _dbCommand As SqlCommand
		Dim _sql As String
		Dim _retorno As Boolean
		_sql = ModeloMedidorDeTanqueDalSql._selectValidarCheckSumDeRegistroPAFSQL
		_dbCommand = New _
			SqlCommand(_sql, DirectCast(BDados.Conexao, SqlConnection))
		' The parameter is declared here rather than in a helper. Its size of 10 has no effect,
		' because size is ignored for fixed-length types such as Int.
		_dbCommand.Parameters.Add("@Cd_ModeloMedidorDeTanque", SqlDbType.Int, 10, "Cd_ModeloMedidorDeTanque")
		With ModeloMedidorDeTanqueBO
			If Not .CdModeloMedidorDeTanque = Nothing Then
				_dbCommand.Parameters("@Cd_ModeloMedidorDeTanque").Value = .CdModeloMedidorDeTanque
			Else
				_dbCommand.Parameters("@Cd_ModeloMedidorDeTanque").Value = Convert.DBNull
			End If
		End With
		Try
			' Uses the same rule as the table check: True only when the scalar equals 0, with a
			' zero code sent as DBNull above.
			If _dbCommand.ExecuteScalar = 0 Then
				_retorno = True
			End If
			Return _retorno
		Catch exc As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_dbCommand, exc), exc)
		Catch exc As Exception
			Throw exc
		End Try
	End Function

	' Apartir dos métodos abaixo são criado métodos auxiliares do DAL.

	Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
		' The helpers from here on only build commands on the given connection. They neither set
		' values nor execute, so the caller fills every parameter before running the command.
		Dim _sql As String
		_sql = ModeloMedidorDeTanqueDalSql._consultarSQLInsert()
		Dim _dbCommand As New SqlCommand(_sql, DirectCast(conexao, SqlConnection))
		With _dbCommand.Parameters
			' The source column names matter only to a data adapter; direct execution uses just
			' the parameter names and values.
			.Add("@Cd_ModeloMedidorDeTanque", SqlDbType.Int, 10, "Cd_ModeloMedidorDeTanque")
			' Descriptions longer than the declared 50 characters are cut to that size when sent.
			.Add("@Ds_ModeloMedidorDeTanque", SqlDbType.VarChar, 50, "Ds_ModeloMedidorDeTanque")
			' The size of 6 is ignored, because Bit is a fixed-length type.
			.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
		End With
		Return _dbCommand
	End Function

	Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
		Dim _sql As String
		_sql = ModeloMedidorDeTanqueDalSql._consultarSQLUpdate
		Dim _dbCommand As New SqlCommand(_sql, DirectCast(conexao, SqlConnection))
		With _dbCommand.Parameters
			' Declares the same three parameters as the insert command, because _alterar binds the
			' same three values.
			.Add("@Cd_ModeloMedidorDeTanque", SqlDbType.Int, 10, "Cd_ModeloMedidorDeTanque")
			.Add("@Ds_ModeloMedidorDeTanque", SqlDbType.VarChar, 50, "Ds_ModeloMedidorDeTanque")
			.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
		End With
		Return _dbCommand
	End Function

	Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdModeloMedidorDeTanque As Integer) As System.Data.Common.DbCommand
		Dim _sql As String
		_sql = ModeloMedidorDeTanqueDalSql._consultarSQLDelete
		Dim _dbCommand As New SqlCommand(_sql, DirectCast(conexao, SqlConnection))
		With _dbCommand.Parameters
			' Only the key is declared, and _excluir sets its value.
			.Add("@Cd_ModeloMedidorDeTanque", SqlDbType.Int, 10, "Cd_ModeloMedidorDeTanque")
		End With
		Return _dbCommand
	End Function

	Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
		Dim _sql As String
		' Only the key parameter is declared, and _atualizarCheckSumDeRegistroPAF fills it.
		_sql = ModeloMedidorDeTanqueDalSql._selectUpDateCheckSumDeRegistroPAFSQL
		Dim _dbCommand As New SqlCommand(_sql, DirectCast(conexao, SqlConnection))
		With _dbCommand.Parameters
			.Add("@Cd_ModeloMedidorDeTanque", SqlDbType.Int, 10, "Cd_ModeloMedidorDeTanque")
		End With
		Return _dbCommand
	End Function

	Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
		Dim _sql As String
		_sql = ModeloMedidorDeTanqueDalSql._selectUpDateCheckSumDeTabelaPAFSQL
		' The command is returned without parameters, so _atualizarCheckSumDeTabelaPAF runs it as
		' it is.
		Dim _dbCommand As New SqlCommand(_sql, DirectCast(conexao, SqlConnection))
		Return _dbCommand
	End Function

End Class
