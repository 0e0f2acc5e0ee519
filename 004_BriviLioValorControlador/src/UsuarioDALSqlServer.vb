' Implements IUsuarioDAL against SQL Server, using the SQL text from UsuarioDALSQL and the
' connection held by BancoDeDados.Conexao. Reads bind only the filters that were supplied and
' return a DbDataReader or a scalar. Writes copy a UsuarioBO into a command prepared by the
' private _consultarComando helpers. Each method casts the connection with DirectCast, so it must
' be an open SqlConnection, and SqlException is wrapped in ExecuteSqlException with the command's
' details.
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports BriviLio.Valor.Comum.Conversor

Public Class UsuarioDALSqlServer
	Implements IUsuarioDAL

#Region " _consultar(ByRef BDados As BancoDeDados, Optional ByVal IdUsuario As Int32 = 0, Optional ByVal IdGrupoUsuario As Int32 = 0, Optional ByVal NmUsuario As String = "") As System.Data.Common.DbDataReader "
    ''' <summary>
    ''' A filter left at its default binds no parameter: IdUsuario 0, IdGrupoUsuario 0 or a blank
    ''' NmUsuario. All three values also go to _consultarSQLSelect, whose text may reference only
    ''' the parameters bound here. The caller must close the returned reader.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal IdUsuario As Int32 = 0, Optional ByVal IdGrupoUsuario As Int32 = 0, Optional ByVal NmUsuario As String = "") As System.Data.Common.DbDataReader Implements IUsuarioDAL._consultar
        Dim SQL As String = UsuarioDALSQL._consultarSQLSelect(IdUsuario, IdGrupoUsuario, NmUsuario)
        Dim Comando As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))

        If IdUsuario <> 0 Then
            With Comando
                .Parameters.Add("@IdUsuario", SqlDbType.Int)
                .Parameters("@IdUsuario").Value = IdUsuario
            End With
        End If

        If IdGrupoUsuario <> 0 Then
            With Comando
                .Parameters.Add("@IdGrupoUsuario", SqlDbType.Int)
                .Parameters("@IdGrupoUsuario").Value = IdGrupoUsuario
            End With
        End If

        ' Blankness is tested on the trimmed name, but the untrimmed value is sent. For example, '
        ' ana ' binds ' ana ', while '   ' binds nothing.
        If NmUsuario.Trim() <> "" Then
            With Comando
                .Parameters.Add("@NmUsuario", SqlDbType.VarChar)
                .Parameters("@NmUsuario").Value = NmUsuario
            End With
        End If

		' As in the other members, a SqlException becomes ExecuteSqlException, with a message from
		' ParaString.MergeSqlEParametro and the original as InnerException.
		Try
			Return Comando.ExecuteReader()
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
    End Function
#End Region

#Region " _obter(ByRef BDados As BancoDeDados, ByRef IdUsuario As Int32, ByRef NmUsuario As String) As System.Data.Common.DbDataReader "
    ''' <summary>
    ''' Looks up a user by id, by name, or by both, with the SQL chosen by _obterSQLSelect from the
    ''' same two values.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef IdUsuario As Int32, ByRef NmUsuario As String) As System.Data.Common.DbDataReader Implements IUsuarioDAL._obter
        Dim SQL As String = UsuarioDALSQL._obterSQLSelect(IdUsuario, NmUsuario)
        Dim Comando As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))

        If IdUsuario <> 0 Then
            With Comando
                .Parameters.Add("@IdUsuario", SqlDbType.Int)
                .Parameters("@IdUsuario").Value = IdUsuario
            End With
        End If

        ' Unlike _consultar, this test does not trim, so '  ' is bound as a parameter. A Nothing
        ' name compares equal to String.Empty in VB, so it binds nothing.
        If NmUsuario <> String.Empty Then
            With Comando
                .Parameters.Add("@NmUsuario", SqlDbType.VarChar)
                .Parameters("@NmUsuario").Value = NmUsuario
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

#Region " _incluir(ByRef BDados As BancoDeDados, ByRef UsuarioBO As UsuarioBO) "
    ''' <summary>
    ''' Maps the BO onto the insert parameters. DsHashSenha and NmUsuario become '' when Nothing,
    ''' and IdGrupoUsuario and IdUsuario become NULL when 0. For example, IdGrupoUsuario 0 with
    ''' NmUsuario 'ana' sends NULL and 'ana'.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef UsuarioBO As UsuarioBO) Implements IUsuarioDAL._incluir
        Dim Comando As System.Data.Common.DbCommand
        Comando = _consultarComandoIncluir(BDados.Conexao)
        With UsuarioBO
            If .DsHashSenha IsNot Nothing Then
                Comando.Parameters("@DsHashSenha").Value = .DsHashSenha
            Else
                Comando.Parameters("@DsHashSenha").Value = String.Empty
            End If

            If .IdGrupoUsuario <> 0 Then
                Comando.Parameters("@IdGrupoUsuario").Value = .IdGrupoUsuario
            Else
                Comando.Parameters("@IdGrupoUsuario").Value = System.Convert.DBNull
            End If

            If .IdUsuario <> 0 Then
                Comando.Parameters("@IdUsuario").Value = .IdUsuario
            Else
                Comando.Parameters("@IdUsuario").Value = System.Convert.DBNull
            End If

            If .NmUsuario IsNot Nothing Then
                Comando.Parameters("@NmUsuario").Value = .NmUsuario
            Else
                Comando.Parameters("@NmUsuario").Value = String.Empty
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

#Region " _alterar(ByRef BDados As BancoDeDados, ByRef UsuarioBO As UsuarioBO) "
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef UsuarioBO As UsuarioBO) Implements IUsuarioDAL._alterar
        Dim Comando As System.Data.Common.DbCommand
        Comando = _consultarComandoAtualizar(BDados.Conexao)
        With UsuarioBO
            If .DsHashSenha IsNot Nothing Then
                Comando.Parameters("@DsHashSenha").Value = .DsHashSenha
            Else
                Comando.Parameters("@DsHashSenha").Value = String.Empty
            End If

            If .IdGrupoUsuario <> 0 Then
                Comando.Parameters("@IdGrupoUsuario").Value = .IdGrupoUsuario
            Else
                Comando.Parameters("@IdGrupoUsuario").Value = System.Convert.DBNull
            End If

            If .IdUsuario <> 0 Then
                Comando.Parameters("@IdUsuario").Value = .IdUsuario
            Else
                Comando.Parameters("@IdUsuario").Value = System.Convert.DBNull
            End If

            If .NmUsuario IsNot Nothing Then
                Comando.Parameters("@NmUsuario").Value = .NmUsuario
            Else
                Comando.Parameters("@NmUsuario").Value = String.Empty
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

#Region " _excluir(ByRef BDados As BancoDeDados, ByRef IdUsuario As Int32) "
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef IdUsuario As Int32) Implements IUsuarioDAL._excluir
        Dim Comando As System.Data.Common.DbCommand
        Comando = _consultarComandoExcluir(BDados.Conexao, IdUsuario)
        Comando.Parameters("@IdUsuario").Value = IdUsuario

		Try
			Comando.ExecuteNonQuery()
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
    End Sub
#End Region

#Region " _existe(ByRef BDados As BancoDeDados, ByRef IdUsuario As Int32) As Boolean "
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef IdUsuario As Int32) As Boolean Implements IUsuarioDAL._existe
        Dim SQL As String = UsuarioDALSQL._existeSQLSelect(IdUsuario)
        Dim Comando As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))
        Dim ret As String

        If IdUsuario <> 0 Then
            With Comando
                .Parameters.Add("@IdUsuario", SqlDbType.Int)
                .Parameters("@IdUsuario").Value = IdUsuario
            End With
        End If

		Try
			' When no row comes back, the scalar is Nothing, which compares equal to String.Empty
			' and so gives False. Any non-empty value gives True.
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
    ''' Runs the parameterless text from _consultarSQLSelectIdentificador and converts its single
    ''' scalar to Int32.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements IUsuarioDAL._consultarIdentificador
        Dim SQL As String = UsuarioDALSQL._consultarSQLSelectIdentificador()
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

#Region " _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdUsuario As Int32) As Int32 "
    ''' <summary>
    ''' Returns the checksum scalar for the user as Int32.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdUsuario As Int32) As Int32 Implements IUsuarioDAL._obterNoCheckSum
        Dim SQL As String = UsuarioDALSQL._obterNoCheckSumSQLSelect(IdUsuario)
        Dim Comando As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))

        If IdUsuario <> 0 Then
            With Comando
                .Parameters.Add("@IdUsuario", SqlDbType.Int)
                .Parameters("@IdUsuario").Value = IdUsuario
            End With
        End If

		Try
			' A database NULL maps to 0. The scalar query runs once for this test and again to
			' read the value.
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
	''' The parameter names must match both the placeholders in _consultarSQLInsert and the lookups
	''' in _incluir. DsHashSenha is sized at 32 characters and NmUsuario at 20, and SqlClient sends
	''' at most that many characters of a longer string.
	''' </summary>
	Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
		Dim SQL As String = UsuarioDALSQL._consultarSQLInsert()
		Dim Comando As New SqlCommand(SQL, DirectCast(conexao, SqlConnection))

		With Comando
			.Parameters.Add("@DsHashSenha", SqlDbType.VarChar, 32, "DsHashSenha")
			.Parameters.Add("@IdGrupoUsuario", SqlDbType.Int, 10, "IdGrupoUsuario")
			.Parameters.Add("@IdUsuario", SqlDbType.Int, 10, "IdUsuario")
			.Parameters.Add("@NmUsuario", SqlDbType.VarChar, 20, "NmUsuario")
		End With
		Return Comando
	End Function

	''' <summary>
	''' Declares the same four parameters as the insert helper, paired with _consultarSQLUpdate for
	''' _alterar. A rename must be made in both helpers and in the SQL text.
	''' </summary>
	Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
		Dim SQL As String = UsuarioDALSQL._consultarSQLUpdate()
		Dim Comando As New SqlCommand(SQL, DirectCast(conexao, SqlConnection))

		With Comando
			.Parameters.Add("@DsHashSenha", SqlDbType.VarChar, 32, "DsHashSenha")
			.Parameters.Add("@IdGrupoUsuario", SqlDbType.Int, 10, "IdGrupoUsuario")
			.Parameters.Add("@IdUsuario", SqlDbType.Int, 10, "IdUsuario")
			.Parameters.Add("@NmUsuario", SqlDbType.VarChar, 20, "NmUsuario")
		End With
		Return Comando
	End Function

	Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef IdUsuario As Int32) As System.Data.Common.DbCommand
		Dim SQL As String = UsuarioDALSQL._consultarSQLDelete()
		Dim Comando As New SqlCommand(SQL, DirectCast(conexao, SqlConnection))

		With Comando
			.Parameters.Add("@IdUsuario", SqlDbType.Int, 10, "IdUsuario")
		End With
		Return Comando
	End Function

#End Region

End Class
