' Implements IUsuarioClienteDAL against SQL Server. Each member takes the connection from
' BancoDeDados.Conexao, gets its SQL text from UsuarioClienteDALSQL, binds parameters by name and
' executes the command. Reads return a live DbDataReader or a scalar. Writes fill a command built
' by the private _consultarComando helpers from a UsuarioClienteBO. Each method casts the
' connection with DirectCast, so it must be an open SqlConnection, and any SqlException is
' rethrown as ExecuteSqlException.
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports BriviLio.Valor.Comum.Conversor

Public Class UsuarioClienteDALSqlServer
	Implements IUsuarioClienteDAL

#Region " _consultar(ByRef BDados As BancoDeDados, Optional ByVal IdUsuarioCliente As Int32 = 0) As System.Data.Common.DbDataReader "
    ''' <summary>
    ''' Returns a reader over the rows selected by the text from _consultarSQLSelect. With the
    ''' default IdUsuarioCliente of 0, no parameter is bound. The caller owns the reader and must
    ''' close it before running another command on the same connection.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal IdUsuarioCliente As Int32 = 0) As System.Data.Common.DbDataReader Implements IUsuarioClienteDAL._consultar
        Dim SQL As String = UsuarioClienteDALSQL._consultarSQLSelect(IdUsuarioCliente)
        Dim Comando As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))

        ' The same id goes to the SQL builder above, but it is bound only when nonzero. The text
        ' returned for 0 must therefore not reference @IdUsuarioCliente, or execution fails with a
        ' SqlException.
        If IdUsuarioCliente <> 0 Then
            With Comando
                .Parameters.Add("@IdUsuarioCliente", SqlDbType.Int)
                .Parameters("@IdUsuarioCliente").Value = IdUsuarioCliente
            End With
        End If

        Try
			Return Comando.ExecuteReader()
		Catch ex As SqlClient.SqlException
			' The wrapper's message is built by ParaString.MergeSqlEParametro from the failing
			' command and the exception, and the SqlException is kept as InnerException. Every
			' other exception is rethrown as it is.
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
    End Function
#End Region

#Region " _obter(ByRef BDados As BancoDeDados, ByRef IdUsuarioCliente As Int32) As System.Data.Common.DbDataReader "
    ''' <summary>
    ''' Works like _consultar, with the text taken from _obterSQLSelect. The returned reader stays
    ''' attached to BDados.Conexao until the caller closes it.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef IdUsuarioCliente As Int32) As System.Data.Common.DbDataReader Implements IUsuarioClienteDAL._obter
        Dim SQL As String = UsuarioClienteDALSQL._obterSQLSelect(IdUsuarioCliente)
        Dim Comando As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))

        If IdUsuarioCliente <> 0 Then
            With Comando
                .Parameters.Add("@IdUsuarioCliente", SqlDbType.Int)
                .Parameters("@IdUsuarioCliente").Value = IdUsuarioCliente
            End With
        End If

        Try
			Return Comando.ExecuteReader()
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
    End Function
#End Region

#Region " _incluir(ByRef BDados As BancoDeDados, ByRef UsuarioClienteBO As UsuarioClienteBO) "
    ''' <summary>
    ''' Copies five BO properties into the parameters prepared by _consultarComandoIncluir, then
    ''' runs the insert text. Nothing is read back, so any key the database assigns is not returned
    ''' here.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef UsuarioClienteBO As UsuarioClienteBO) Implements IUsuarioClienteDAL._incluir
        Dim Comando As System.Data.Common.DbCommand
        Comando = _consultarComandoIncluir(BDados.Conexao)
        With UsuarioClienteBO
            ' Null strings are sent as '' and zero ids as NULL. For example, a BO with DsEmail
            ' Nothing and IdCliente 0 inserts DsEmail '' and IdCliente NULL.
            If .DsEmail IsNot Nothing Then
                Comando.Parameters("@DsEmail").Value = .DsEmail
            Else
                Comando.Parameters("@DsEmail").Value = String.Empty
            End If

            If .DsTelefone IsNot Nothing Then
                Comando.Parameters("@DsTelefone").Value = .DsTelefone
            Else
                Comando.Parameters("@DsTelefone").Value = String.Empty
            End If

            If .IdCliente <> 0 Then
                Comando.Parameters("@IdCliente").Value = .IdCliente
            Else
                Comando.Parameters("@IdCliente").Value = System.Convert.DBNull
            End If

            ' IdUsuarioCliente follows the same rule, so a BO whose id is still 0 sends NULL
            ' rather than 0.
            If .IdUsuarioCliente <> 0 Then
                Comando.Parameters("@IdUsuarioCliente").Value = .IdUsuarioCliente
            Else
                Comando.Parameters("@IdUsuarioCliente").Value = System.Convert.DBNull
            End If

            If .NmUsuarioCliente IsNot Nothing Then
                Comando.Parameters("@NmUsuarioCliente").Value = .NmUsuarioCliente
            Else
                Comando.Parameters("@NmUsuarioCliente").Value = String.Empty
            End If

        End With

        Try
            Comando.ExecuteNonQuery()
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
    End Sub
#End Region

#Region " _alterar(ByRef BDados As BancoDeDados, ByRef UsuarioClienteBO As UsuarioClienteBO) "
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef UsuarioClienteBO As UsuarioClienteBO) Implements IUsuarioClienteDAL._alterar
        Dim Comando As System.Data.Common.DbCommand
        Comando = _consultarComandoAtualizar(BDados.Conexao)
        With UsuarioClienteBO
            If .DsEmail IsNot Nothing Then
                Comando.Parameters("@DsEmail").Value = .DsEmail
            Else
                Comando.Parameters("@DsEmail").Value = String.Empty
            End If

            If .DsTelefone IsNot Nothing Then
                Comando.Parameters("@DsTelefone").Value = .DsTelefone
            Else
                Comando.Parameters("@DsTelefone").Value = String.Empty
            End If

            If .IdCliente <> 0 Then
                Comando.Parameters("@IdCliente").Value = .IdCliente
            Else
                Comando.Parameters("@IdCliente").Value = System.Convert.DBNull
            End If

            If .IdUsuarioCliente <> 0 Then
                Comando.Parameters("@IdUsuarioCliente").Value = .IdUsuarioCliente
            Else
                Comando.Parameters("@IdUsuarioCliente").Value = System.Convert.DBNull
            End If

            If .NmUsuarioCliente IsNot Nothing Then
                Comando.Parameters("@NmUsuarioCliente").Value = .NmUsuarioCliente
            Else
                Comando.Parameters("@NmUsuarioCliente").Value = String.Empty
            End If

        End With

        Try
            Comando.ExecuteNonQuery()
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
    End Sub
#End Region

#Region " _excluir(ByRef BDados As BancoDeDados, ByRef IdUsuarioCliente As Int32) "
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef IdUsuarioCliente As Int32) Implements IUsuarioClienteDAL._excluir
        Dim Comando As System.Data.Common.DbCommand
        Comando = _consultarComandoExcluir(BDados.Conexao, IdUsuarioCliente)
        Comando.Parameters("@IdUsuarioCliente").Value = IdUsuarioCliente

        Try
            Comando.ExecuteNonQuery()
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
    End Sub
#End Region

#Region " _existe(ByRef BDados As BancoDeDados, ByRef IdUsuarioCliente As Int32) As Boolean "
    ''' <summary>
    ''' Treats the first column of the first row as text.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef IdUsuarioCliente As Int32) As Boolean Implements IUsuarioClienteDAL._existe
        Dim SQL As String = UsuarioClienteDALSQL._existeSQLSelect(IdUsuarioCliente)
        Dim Comando As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))
        Dim ret As String

        If IdUsuarioCliente <> 0 Then
            With Comando
                .Parameters.Add("@IdUsuarioCliente", SqlDbType.Int)
                .Parameters("@IdUsuarioCliente").Value = IdUsuarioCliente
            End With
        End If

        Try
            ' When no row comes back, ExecuteScalar gives Nothing. VB string comparison treats
            ' Nothing as equal to String.Empty, so the method returns False. Any non-empty value
            ' returns True.
            ret = CStr(Comando.ExecuteScalar)

            If ret <> String.Empty Then
                Return True
            Else
                Return False
            End If
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
    End Function
#End Region

#Region " _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 "
    ''' <summary>
    ''' Runs the parameterless text from _consultarSQLSelectIdentificador and converts its scalar to
    ''' Int32 with CType.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements IUsuarioClienteDAL._consultarIdentificador
        Dim SQL As String = UsuarioClienteDALSQL._consultarSQLSelectIdentificador()
        Dim Comando As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))

        Try
            Return CType(Comando.ExecuteScalar, Int32)
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
    End Function
#End Region

#Region " _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdUsuarioCliente As Int32) As Int32 "
    ''' <summary>
    ''' Returns the checksum scalar for the id as Int32, with the same bind-only-if-nonzero rule as
    ''' the other reads.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdUsuarioCliente As Int32) As Int32 Implements IUsuarioClienteDAL._obterNoCheckSum
        Dim SQL As String = UsuarioClienteDALSQL._obterNoCheckSumSQLSelect(IdUsuarioCliente)
        Dim Comando As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))

        If IdUsuarioCliente <> 0 Then
            With Comando
                .Parameters.Add("@IdUsuarioCliente", SqlDbType.Int)
                .Parameters("@IdUsuarioCliente").Value = IdUsuarioCliente
            End With
        End If

        Try
            ' A database NULL maps to 0. ExecuteScalar runs once for this test and once more to
            ' read the value, so the query executes twice.
            If IsDBNull(Comando.ExecuteScalar) Then
                Return 0
            Else
                Return CType(Comando.ExecuteScalar, Int32)
            End If
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
    End Function
#End Region

#Region " _consultarComando "


	''' <summary>
	''' The five parameter names here must match the placeholders in _consultarSQLInsert and the
	''' names _incluir looks up, because Parameters(name) throws for a name that was never added.
	''' The VarChar sizes cap what is sent: 200 for e-mail, 59 for phone and 20 for name.
	''' </summary>
	Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
		Dim SQL As String = UsuarioClienteDALSQL._consultarSQLInsert()
		Dim Comando As New SqlCommand(SQL, DirectCast(conexao, SqlConnection))

		With Comando
			.Parameters.Add("@DsEmail", SqlDbType.VarChar, 200, "DsEmail")
			.Parameters.Add("@DsTelefone", SqlDbType.VarChar, 59, "DsTelefone")
			.Parameters.Add("@IdCliente", SqlDbType.Int, 10, "IdCliente")
			.Parameters.Add("@IdUsuarioCliente", SqlDbType.Int, 10, "IdUsuarioCliente")
			.Parameters.Add("@NmUsuarioCliente", SqlDbType.VarChar, 20, "NmUsuarioCliente")
		End With
		Return Comando
	End Function

	''' <summary>
	''' Declares the same parameter list as the insert helper, for use with _consultarSQLUpdate in
	''' _alterar. Keep the two lists in step.
	''' </summary>
	Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
		Dim SQL As String = UsuarioClienteDALSQL._consultarSQLUpdate()
		Dim Comando As New SqlCommand(SQL, DirectCast(conexao, SqlConnection))

		With Comando
			.Parameters.Add("@DsEmail", SqlDbType.VarChar, 200, "DsEmail")
			.Parameters.Add("@DsTelefone", SqlDbType.VarChar, 59, "DsTelefone")
			.Parameters.Add("@IdCliente", SqlDbType.Int, 10, "IdCliente")
			.Parameters.Add("@IdUsuarioCliente", SqlDbType.Int, 10, "IdUsuarioCliente")
			.Parameters.Add("@NmUsuarioCliente", SqlDbType.VarChar, 20, "NmUsuarioCliente")
		End With
		Return Comando
	End Function

	Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef IdUsuarioCliente As Int32) As System.Data.Common.DbCommand
		Dim SQL As String = UsuarioClienteDALSQL._consultarSQLDelete()
		Dim Comando As New SqlCommand(SQL, DirectCast(conexao, SqlConnection))

		With Comando
			.Parameters.Add("@IdUsuarioCliente", SqlDbType.Int, 10, "IdUsuarioCliente")
		End With
		Return Comando
	End Function

#End Region

End Class
