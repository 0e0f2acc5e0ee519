' Reads and writes client records in SQL Server through System.Data.SqlClient, taking each SQL
' text from ClienteDALSQL and running it on the connection held by BancoDeDados, which must
' already be open. Queries bind only the filters that differ from their "no filter" values and
' return either an open DbDataReader or a scalar. Inserts and updates get a command whose ten
' parameters are already declared, then copy each ClienteBO field into it. Any SqlException is
' rethrown as ExecuteSqlException, with a message that ParaString.MergeSqlEParametro builds from
' the command and the error, and with the original kept as the inner exception.
Imports System.Text
Imports Npgsql
Imports BriviLio.Valor
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor

    ''' <summary>
    ''' Classe de DAL para cliente usando o banco de dados SQL Server
    ''' </summary>
Public Class ClienteDALSqlServer
    Implements IClienteDAL

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional IdCliente As Integer = 0, Optional CdCnpjOucCpf As String = "", Optional NmApelido As String = "", Optional NmCliente As String = "", Optional NoSituacao As Integer = -1) As System.Data.Common.DbDataReader Implements IClienteDAL._consultar
		Dim strSQLSelect As String = ClienteDALSQL._consultarSQLSelect(IdCliente, CdCnpjOucCpf, NmApelido, NmCliente, NoSituacao)
		Dim comando As New System.Data.SqlClient.SqlCommand(strSQLSelect, BDados.Conexao)

		If IdCliente <> 0 Then
			With comando
				.Parameters.Add("@IdCliente", System.Data.SqlDbType.Int)
				.Parameters("@IdCliente").Value = IdCliente
			End With
		End If
		' Trim makes a string of spaces count as no filter, but a non-blank value is bound
		' untrimmed. The string filters must not be Nothing, because calling Trim on Nothing
		' raises an exception.
		If CdCnpjOucCpf.Trim <> "" Then
			With comando
				.Parameters.Add("@CdCnpjOucCpf", System.Data.SqlDbType.VarChar)
				.Parameters("@CdCnpjOucCpf").Value = CdCnpjOucCpf
			End With
		End If
		If NmApelido.Trim <> "" Then
			With comando
				.Parameters.Add("@NmApelido", System.Data.SqlDbType.VarChar)
				.Parameters("@NmApelido").Value = NmApelido
			End With
		End If
		If NmCliente.Trim <> "" Then
			With comando
				.Parameters.Add("@NmCliente", System.Data.SqlDbType.VarChar)
				.Parameters("@NmCliente").Value = NmCliente
			End With
		End If
		' -1, not 0, means "no filter" here, so a situation of 0 can still be searched for.
		If NoSituacao <> -1 Then
			With comando
				.Parameters.Add("@NoSituacao", System.Data.SqlDbType.Int)
				.Parameters("@NoSituacao").Value = NoSituacao
			End With
		End If
		' Tenta consultar
		Try
			' The reader is returned open. The caller owns it and must close it before the same
			' connection runs another command.
			Return comando.ExecuteReader()
		Catch ex As System.Data.SqlClient.SqlException
			' Wrapping the error puts the command and its parameter values into the message, so a
			' failure can be traced to the exact input.
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function
	''' <summary>
	''' Reads a single client by id. An id of 0 adds no parameter, so the SQL that ClienteDALSQL
	''' builds for that id must not expect one.
	''' </summary>
	Private Function _obter(ByRef BDados As BancoDeDados, ByRef IdCliente As Integer) As System.Data.Common.DbDataReader Implements IClienteDAL._obter
		Dim strSQLSelect As String = ClienteDALSQL._obterSQLSelect(IdCliente)
		Dim comando As New System.Data.SqlClient.SqlCommand(strSQLSelect, BDados.Conexao)

		If IdCliente <> 0 Then
			With comando
				.Parameters.Add("@IdCliente", System.Data.SqlDbType.Int)
				.Parameters("@IdCliente").Value = IdCliente
			End With
		End If
		' Tenta consultar
		Try
			Return comando.ExecuteReader()
		Catch ex As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function
	Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ClienteBO As ClienteBO) Implements IClienteDAL._incluir
		' The factory only declares the parameters. Each of the ten gets a value in the With block
		' below, and any parameter added to the factory needs a matching assignment here.
		Dim comando As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
		
		With ClienteBO
			' A text field that is Nothing is stored as an empty string, not as NULL.
			If Not IsNothing(.CdCnpjOucCpf) Then
				comando.Parameters("@CdCnpjOucCpf").Value = .CdCnpjOucCpf 
			Else 
				comando.Parameters("@CdCnpjOucCpf").Value = String.Empty
			End If
			If Not IsNothing(.DsEmailBackupNuvem) Then
				comando.Parameters("@DsEmailBackupNuvem").Value = .DsEmailBackupNuvem 
			Else 
				comando.Parameters("@DsEmailBackupNuvem").Value = String.Empty
			End If
			If Not IsNothing(.DsIPServidorHospedado) Then
				comando.Parameters("@DsIPServidorHospedado").Value = .DsIPServidorHospedado 
			Else 
				comando.Parameters("@DsIPServidorHospedado").Value = String.Empty
			End If
			If Not IsNothing(.DsTelefone) Then
				comando.Parameters("@DsTelefone").Value = .DsTelefone 
			Else 
				comando.Parameters("@DsTelefone").Value = String.Empty
			End If
			' An IdCliente of 0 means no id and is sent as NULL. Any other value is sent as is.
			If .IdCliente <> 0 Then
				comando.Parameters("@IdCliente").Value = .IdCliente 
			Else 
				comando.Parameters("@IdCliente").Value = System.Convert.DBNull
			End If
			If Not IsNothing(.NmApelido) Then
				comando.Parameters("@NmApelido").Value = .NmApelido 
			Else 
				comando.Parameters("@NmApelido").Value = String.Empty
			End If
			If Not IsNothing(.NmCliente) Then
				comando.Parameters("@NmCliente").Value = .NmCliente 
			Else 
				comando.Parameters("@NmCliente").Value = String.Empty
			End If
			' The numeric fields are tested with IsDBNull rather than IsNothing, so only a
			' DBNull.Value held in the property gives NULL. Any other value, including 0, is bound
			' unchanged.
			If Not IsDBNull(.NoPortaHospedado) Then
				comando.Parameters("@NoPortaHospedado").Value = .NoPortaHospedado 
			Else 
				comando.Parameters("@NoPortaHospedado").Value = System.Convert.DBNull
			End If
			If Not IsDBNull(.NoSituacao) Then
				comando.Parameters("@NoSituacao").Value = .NoSituacao 
			Else 
				comando.Parameters("@NoSituacao").Value = System.Convert.DBNull
			End If
			If Not IsDBNull(.NoInterface) Then
				comando.Parameters("@NoInterface").Value = .NoInterface 
			Else 
				comando.Parameters("@NoInterface").Value = System.Convert.DBNull
			End If
		End With

		Try
			comando.ExecuteNonQuery()
		Catch ex As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub
	''' <summary>
	''' Applies the same binding rules as _incluir but runs the UPDATE text. A change to how a field
	''' is bound should be made in both methods so that inserted and updated rows store values
	''' alike.
	''' </summary>
	Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ClienteBO As ClienteBO) Implements IClienteDAL._alterar
		Dim comando As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
		
		With ClienteBO
			If Not IsNothing(.CdCnpjOucCpf) Then
				comando.Parameters("@CdCnpjOucCpf").Value = .CdCnpjOucCpf 
			Else 
				comando.Parameters("@CdCnpjOucCpf").Value = String.Empty
			End If
			If Not IsNothing(.DsEmailBackupNuvem) Then
				comando.Parameters("@DsEmailBackupNuvem").Value = .DsEmailBackupNuvem 
			Else 
				comando.Parameters("@DsEmailBackupNuvem").Value = String.Empty
			End If
			If Not IsNothing(.DsIPServidorHospedado) Then
				comando.Parameters("@DsIPServidorHospedado").Value = .DsIPServidorHospedado 
			Else 
				comando.Parameters("@DsIPServidorHospedado").Value = String.Empty
			End If
			If Not IsNothing(.DsTelefone) Then
				comando.Parameters("@DsTelefone").Value = .DsTelefone 
			Else 
				comando.Parameters("@DsTelefone").Value = String.Empty
			End If
			If .IdCliente <> 0 Then
				comando.Parameters("@IdCliente").Value = .IdCliente 
			Else 
				comando.Parameters("@IdCliente").Value = System.Convert.DBNull
			End If
			If Not IsNothing(.NmApelido) Then
				comando.Parameters("@NmApelido").Value = .NmApelido 
			Else 
				comando.Parameters("@NmApelido").Value = String.Empty
			End If
			If Not IsNothing(.NmCliente) Then
				comando.Parameters("@NmCliente").Value = .NmCliente 
			Else 
				comando.Parameters("@NmCliente").Value = String.Empty
			End If
			If Not IsDBNull(.NoPortaHospedado) Then
				comando.Parameters("@NoPortaHospedado").Value = .NoPortaHospedado 
			Else 
				comando.Parameters("@NoPortaHospedado").Value = System.Convert.DBNull
			End If
			If Not IsDBNull(.NoSituacao) Then
				comando.Parameters("@NoSituacao").Value = .NoSituacao 
			Else 
				comando.Parameters("@NoSituacao").Value = System.Convert.DBNull
			End If
			If Not IsDBNull(.NoInterface) Then
				comando.Parameters("@NoInterface").Value = .NoInterface 
			Else 
				comando.Parameters("@NoInterface").Value = System.Convert.DBNull
			End If
		End With

		Try
			comando.ExecuteNonQuery()
		Catch ex As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub
	Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef IdCliente As Integer) Implements IClienteDAL._excluir
		' The factory declares @IdCliente but does not set it, so its value is assigned on the
		' next line.
		Dim comando As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, IdCliente)
		
		comando.Parameters("@IdCliente").Value = IdCliente

		Try
			comando.ExecuteNonQuery()
		Catch ex As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub
	''' <summary>
	''' Returns True when the scalar query yields a non-empty value. With no row, ExecuteScalar
	''' returns Nothing, and Visual Basic compares Nothing as equal to String.Empty, so the result
	''' is False. A row whose first column holds 5 gives "5" and returns True.
	''' </summary>
	Private Function _existe(ByRef BDados As BancoDeDados, ByRef IdCliente As Integer) As Boolean Implements IClienteDAL._existe
		Dim strSQLSelect As String = ClienteDALSQL._existeSQLSelect(IdCliente)
		Dim comando As New System.Data.SqlClient.SqlCommand(strSQLSelect, BDados.Conexao)
		If IdCliente <> 0 Then
			With comando
				.Parameters.Add("@IdCliente", System.Data.SqlDbType.Int)
				.Parameters("@IdCliente").Value = IdCliente
			End With
		End If
		Dim strResultado As String
		Try
			' The Object result is converted to String implicitly, so this line depends on late
			' binding being allowed.
			strResultado = comando.ExecuteScalar()
			If strResultado <> String.Empty Then
				Return True
			Else
				Return False
			End If
		Catch ex As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function
	''' <summary>
	''' Runs a parameterless scalar query and converts the result implicitly to Integer. A Nothing
	''' result, meaning no row was returned, becomes 0.
	''' </summary>
	Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IClienteDAL._consultarIdentificador
		Dim strSQLSelect As String = ClienteDALSQL._consultarSQLSelectIdentificador
		Dim comando As New System.Data.SqlClient.SqlCommand(strSQLSelect, BDados.Conexao)
		Try
			Return comando.ExecuteScalar()
		Catch ex As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function
	
	''' <summary>
	''' Returns the checksum for one client. The Nothing returned for a NULL column becomes 0 as an
	''' Integer, so callers receive 0 both for a NULL checksum and for a stored 0.
	''' </summary>
	Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdCliente As Integer) As Integer Implements IClienteDAL._obterNoCheckSum
		Dim strSQLSelect As String = ClienteDALSQL._obterNoCheckSumSQLSelect(IdCliente)
		Dim comando As New System.Data.SqlClient.SqlCommand(strSQLSelect, BDados.Conexao)

		If IdCliente <> 0 Then
			With comando
				.Parameters.Add("@IdCliente", System.Data.SqlDbType.Int)
				.Parameters("@IdCliente").Value = IdCliente
			End With
		End If

		' Tenta consultar
		Try
			If IsDBNull(comando.ExecuteScalar) Then
				Return Nothing
			Else
				Return comando.ExecuteScalar
			End If
		Catch ex As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function


''' <summary>
''' Declares each insert parameter with its SQL type, a size (varchar lengths 18, 50, 15, 59, 30 and
''' 50, and 10 for the ints) and a source column name. The names must match the placeholders in
''' ClienteDALSQL._consultarSQLInsert and the keys that _incluir assigns.
''' </summary>
Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
		Dim strSQLInsert As String = ClienteDALSQL._consultarSQLInsert
		Dim comando As New System.Data.SqlClient.SqlCommand(strSQLInsert, conexao)

		comando.Parameters.Add("@CdCnpjOucCpf", System.Data.SqlDbType.VarChar, 18, "CdCnpjOucCpf")
		comando.Parameters.Add("@DsEmailBackupNuvem", System.Data.SqlDbType.VarChar, 50, "DsEmailBackupNuvem")
		comando.Parameters.Add("@DsIPServidorHospedado", System.Data.SqlDbType.VarChar, 15, "DsIPServidorHospedado")
		comando.Parameters.Add("@DsTelefone", System.Data.SqlDbType.VarChar, 59, "DsTelefone")
		comando.Parameters.Add("@IdCliente", System.Data.SqlDbType.Int, 10, "IdCliente")
		comando.Parameters.Add("@NmApelido", System.Data.SqlDbType.VarChar, 30, "NmApelido")
		comando.Parameters.Add("@NmCliente", System.Data.SqlDbType.VarChar, 50, "NmCliente")
		comando.Parameters.Add("@NoPortaHospedado", System.Data.SqlDbType.Int, 10, "NoPortaHospedado")
		comando.Parameters.Add("@NoSituacao", System.Data.SqlDbType.Int, 10, "NoSituacao")
		comando.Parameters.Add("@NoInterface", System.Data.SqlDbType.Int, 10, "NoInterface")
		Return comando
	End Function
	''' <summary>
	''' Declares the same ten parameters as the insert factory, for the text from
	''' _consultarSQLUpdate. Its names must match that text and the keys that _alterar sets.
	''' </summary>
	Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
		Dim strSQLInsert As String = ClienteDALSQL._consultarSQLUpdate
		Dim comando As New System.Data.SqlClient.SqlCommand(strSQLInsert, conexao)

		comando.Parameters.Add("@CdCnpjOucCpf", System.Data.SqlDbType.VarChar, 18, "CdCnpjOucCpf")
		comando.Parameters.Add("@DsEmailBackupNuvem", System.Data.SqlDbType.VarChar, 50, "DsEmailBackupNuvem")
		comando.Parameters.Add("@DsIPServidorHospedado", System.Data.SqlDbType.VarChar, 15, "DsIPServidorHospedado")
		comando.Parameters.Add("@DsTelefone", System.Data.SqlDbType.VarChar, 59, "DsTelefone")
		comando.Parameters.Add("@IdCliente", System.Data.SqlDbType.Int, 10, "IdCliente")
		comando.Parameters.Add("@NmApelido", System.Data.SqlDbType.VarChar, 30, "NmApelido")
		comando.Parameters.Add("@NmCliente", System.Data.SqlDbType.VarChar, 50, "NmCliente")
		comando.Parameters.Add("@NoPortaHospedado", System.Data.SqlDbType.Int, 10, "NoPortaHospedado")
		comando.Parameters.Add("@NoSituacao", System.Data.SqlDbType.Int, 10, "NoSituacao")
		comando.Parameters.Add("@NoInterface", System.Data.SqlDbType.Int, 10, "NoInterface")
		Return comando
	End Function
	Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef IdCliente As Integer) As System.Data.Common.DbCommand
		Dim strSQLDelete As String = ClienteDALSQL._consultarSQLDelete
		Dim comando As New System.Data.SqlClient.SqlCommand(strSQLDelete, conexao)

		comando.Parameters.Add("@IdCliente", System.Data.SqlDbType.Int, 10, "IdCliente")
		Return comando
	End Function
End Class
