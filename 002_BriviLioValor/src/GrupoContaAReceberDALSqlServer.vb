' Runs the SQL Server commands for GrupoContaAReceber records: listing, fetching by code, insert,
' update, delete, existence check, identifier lookup, and checksum update and validation. Each
' interface method gets SQL text from GrupoContaAReceberDALSQL, builds a SqlCommand on the
' connection held by the BancoDeDados argument, binds the record code and fields, and executes it.
' Insert, update, delete and the checksum updates take ready-made, pre-parameterized commands from
' the private helpers at the end of the class. Every method except _excluir treats a code of 0,
' the Integer value of Nothing, as absent: the code is either left unbound or sent as DBNull.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor


''' <summary>
''' Classe de acesso a dados de GrupoContaAReceber para a base de dados SQL Server.
''' </summary>
Public Class GrupoContaAReceberDALSqlServer
    Implements IGrupoContaAReceberDAL

#Region "Métodos Privados"

    ''' <summary>
    ''' The caller owns the returned reader and must close it. Without MARS, a SqlConnection allows
    ''' only one open reader, so the next command on BDados.Conexao fails while this reader stays
    ''' open.
    ''' </summary>
    Private Overloads Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdGrupoContaAReceber As Integer = Nothing) As Data.Common.DbDataReader Implements IGrupoContaAReceberDAL._consultar
 
        Dim cmd As SqlCommand
        Dim SQL As String = GrupoContaAReceberDALSQL._consultarSQLSelect(CdGrupoContaAReceber)

        cmd = New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))

        ' For an Integer, Nothing is 0, so the default call, or a code of 0, adds no parameter.
        ' The SQL text for that same value comes from _consultarSQLSelect, so the text and the
        ' parameter binding must agree.
        If CdGrupoContaAReceber <> Nothing Then
            With cmd
                .Parameters.Add("@CdGrupoContaAReceber", System.Data.SqlDbType.Int)
                .Parameters("@CdGrupoContaAReceber").Value = CdGrupoContaAReceber
            End With
        End If


        ' The execute calls in this class follow one pattern. A SqlException is wrapped in
        ' ExecuteSqlException, whose message is built by ParaString.MergeSqlEParametro from the
        ' command and the error, and the original error is kept as the inner exception.
        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Private Overloads Function _obter(ByRef BDados As BancoDeDados, ByRef CdGrupoContaAReceber As Integer ) As Data.Common.DbDataReader Implements IGrupoContaAReceberDAL._obter

        Dim cmd As SqlCommand
        Dim SQL As String = GrupoContaAReceberDALSQL._obterSQLSelect(CdGrupoContaAReceber)

        cmd = New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))

If CdGrupoContaAReceber <> Nothing Then
            With cmd
                .Parameters.Add("@CdGrupoContaAReceber", System.Data.SqlDbType.Int)
                .Parameters("@CdGrupoContaAReceber").Value = CdGrupoContaAReceber
            End With
       End If


        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' The command arrives from _consultarComandoIncluir with its three parameters already
    ''' declared, so this method only assigns their values. The names here must match the declared
    ''' names exactly, including the underscore form, or the parameter lookup throws.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef GrupoContaAReceberBO As GrupoContaAReceberBO) Implements IGrupoContaAReceberDAL._incluir

        Dim cmd As Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With GrupoContaAReceberBO

            ' A code of 0 is sent as DBNull instead of 0. How the INSERT handles a NULL code is
            ' decided by the SQL text.
            If (.CdGrupoContaAReceber <> Nothing) Then
                cmd.Parameters("@Cd_GrupoContaAReceber").Value = .CdGrupoContaAReceber
            Else
                cmd.Parameters("@Cd_GrupoContaAReceber").Value = Convert.DBNull
            End if

            ' Only a DBNull flag becomes DBNull; any other value, including False, is sent as is.
            if Not IsDBNull(.IcSincronizado)
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
             else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End if

            ' A Nothing name is sent as SQL NULL. A non-null name longer than 30 characters is cut
            ' to 30 by the parameter's declared size, so a 35-character name stores its first 30.
            if (.NmGrupoContaAReceber IsNot Nothing ) Then
                cmd.Parameters("@Nm_GrupoContaAReceber").Value = .NmGrupoContaAReceber
            Else
                cmd.Parameters("@Nm_GrupoContaAReceber").Value = Convert.DBNull
            End If

        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Binds the same three values with the same null rules as _incluir, but on the UPDATE command
    ''' from _consultarComandoAtualizar.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef GrupoContaAReceberBO As GrupoContaAReceberBO) Implements IGrupoContaAReceberDAL._alterar

        Dim cmd As Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With GrupoContaAReceberBO

            If (.CdGrupoContaAReceber <> Nothing) Then
                cmd.Parameters("@Cd_GrupoContaAReceber").Value = .CdGrupoContaAReceber
            Else
                cmd.Parameters("@Cd_GrupoContaAReceber").Value = Convert.DBNull
            End if

            if Not IsDBNull(.IcSincronizado)
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
             else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End if

            if (.NmGrupoContaAReceber IsNot Nothing ) Then
                cmd.Parameters("@Nm_GrupoContaAReceber").Value = .NmGrupoContaAReceber
            Else
                cmd.Parameters("@Nm_GrupoContaAReceber").Value = Convert.DBNull
            End If

End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the other methods, the code is always bound, so a code of 0 is sent as 0 rather than
    ''' DBNull.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdGrupoContaAReceber As Integer) Implements IGrupoContaAReceberDAL._excluir

        Dim cmd As Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao,   CdGrupoContaAReceber)

        With cmd
            .Parameters("@Cd_GrupoContaAReceber").Value = CdGrupoContaAReceber
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when the scalar, converted to String, is non-empty. When the query returns no
    ''' row, ExecuteScalar gives Nothing, and VB string comparison treats Nothing as equal to
    ''' String.Empty, so the result is False.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdGrupoContaAReceber As Integer) As Boolean Implements IGrupoContaAReceberDAL._existe

        Dim cmd As SqlCommand
        Dim SQL As String = GrupoContaAReceberDALSQL._existeSQLSelect(CdGrupoContaAReceber)

        cmd = New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))

        If CdGrupoContaAReceber <> Nothing Then
            With cmd
                .Parameters.Add("@CdGrupoContaAReceber", System.Data.SqlDbType.Int)
                .Parameters("@CdGrupoContaAReceber").Value = CdGrupoContaAReceber
            End With
        End If

        Dim ScalarString As String
        Try
            ScalarString = cmd.ExecuteScalar()
            If ScalarString <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Takes no parameters. The first column of the first row from _consultarSQLSelectIdentificador
    ''' is converted to Integer, and a value that cannot convert raises an exception, which is
    ''' rethrown from the general Catch.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IGrupoContaAReceberDAL._consultarIdentificador

        Dim cmd As SqlCommand
        Dim SQL As String = GrupoContaAReceberDALSQL._consultarSQLSelectIdentificador()

        cmd = New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))

        Try
            Return CType(cmd.ExecuteScalar(), Integer)
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Reads a single checksum value for one code. The code is bound only when it is non-zero, the
    ''' same way as in _consultar.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdGrupoContaAReceber As Integer ) As Integer Implements IGrupoContaAReceberDAL._obterNoCheckSum

        Dim cmd As SqlCommand
        Dim SQL As String = GrupoContaAReceberDALSQL._obterNoCheckSumSQLSelect(CdGrupoContaAReceber)

        cmd = New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))

        If CdGrupoContaAReceber <> Nothing Then
            With cmd
                .Parameters.Add("@CdGrupoContaAReceber", System.Data.SqlDbType.Int)
                .Parameters("@CdGrupoContaAReceber").Value = CdGrupoContaAReceber
            End With
        End If

        Try
            ' A DBNull result returns 0. Otherwise the command is executed a second time, and that
            ' second result is converted to Integer.
            If IsDBNull(cmd.ExecuteScalar()) Then
                Return 0
            Else
                Return CType(cmd.ExecuteScalar(), Integer)
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Recomputes the stored checksum for one record. Only the code is bound, and a code of 0 is
    ''' sent as DBNull.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef GrupoContaAReceberBO As GrupoContaAReceberBO) Implements IGrupoContaAReceberDAL._atualizarCheckSumDeRegistroPAF

        Dim cmd As Data.Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With GrupoContaAReceberBO

            If (.CdGrupoContaAReceber <> Nothing) Then
                cmd.Parameters("@Cd_GrupoContaAReceber").Value = .CdGrupoContaAReceber
            Else
                cmd.Parameters("@Cd_GrupoContaAReceber").Value = Convert.DBNull
            End if

        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-level checksum update from the helper. The command has no parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IGrupoContaAReceberDAL._atualizarCheckSumDeTabelaPAF

        Dim cmd As Data.Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True exactly when the scalar result equals 0, and False for any other value. The
    ''' comparison is late-bound, because ExecuteScalar returns Object.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IGrupoContaAReceberDAL._validarCheckSumDeTabelaPAF

        Dim cmd As SqlCommand
        Dim SQL As String = GrupoContaAReceberDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        cmd = New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))

        Dim existeDiferenca As Boolean = False
        Try
            If cmd.ExecuteScalar() = 0 Then
                existeDiferenca = True
            End If
            Return existeDiferenca
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef GrupoContaAReceberBO As GrupoContaAReceberBO) As Boolean Implements IGrupoContaAReceberDAL._validarCheckSumDeRegistroPAF

        Dim cmd As SqlCommand
        Dim SQL As String = GrupoContaAReceberDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        cmd = New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))
        cmd.Parameters.Add("@Cd_GrupoContaAReceber", System.Data.SqlDbType.Int, 10, "Cd_GrupoContaAReceber")

        ' The variable is left uninitialized, so it holds the Boolean default, False, unless the
        ' scalar equals 0.
        Dim existeDiferenca As Boolean

        With GrupoContaAReceberBO

             If (.CdGrupoContaAReceber <> Nothing) Then
                cmd.Parameters("@Cd_GrupoContaAReceber").Value = .CdGrupoContaAReceber
            Else
                cmd.Parameters("@Cd_GrupoContaAReceber").Value = Convert.DBNull
            End if

        End With

        Try
            If cmd.ExecuteScalar() = 0 Then
                existeDiferenca = True
            End If
            Return existeDiferenca
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Métodos Auxiliares Privados"

''' <summary>
''' Builds the INSERT command with parameter types and sizes: Int for the code, Bit for the flag and
''' VarChar(30) for the name. The source-column names take effect only when a data adapter uses the
''' command; this class assigns the values itself.
''' </summary>
Private Function _consultarComandoIncluir(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim cmd As SqlCommand
        Dim SQL As String = GrupoContaAReceberDALSQL._consultarSQLInsert()
        cmd = New SqlCommand(SQL, DirectCast(conexao, SqlConnection))
        cmd.Parameters.Add("@Cd_GrupoContaAReceber", System.Data.SqlDbType.Int, 10, "Cd_GrupoContaAReceber")
        cmd.Parameters.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Nm_GrupoContaAReceber", System.Data.SqlDbType.VarChar, 30, "Nm_GrupoContaAReceber")
        Return cmd
    End Function

    ''' <summary>
    ''' Declares the same three parameters as the insert helper, so _alterar can bind them the same
    ''' way.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim cmd As SqlCommand
        Dim SQL As String = GrupoContaAReceberDALSQL._consultarSQLUpdate()
        cmd = New SqlCommand(SQL, DirectCast(conexao, SqlConnection))
        cmd.Parameters.Add("@Cd_GrupoContaAReceber", System.Data.SqlDbType.Int, 10, "Cd_GrupoContaAReceber")
        cmd.Parameters.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Nm_GrupoContaAReceber", System.Data.SqlDbType.VarChar, 30, "Nm_GrupoContaAReceber")
        Return cmd
    End Function

    ''' <summary>
    ''' The CdGrupoContaAReceber argument is not read here. The value is assigned by _excluir after
    ''' the command is returned.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Data.Common.DbConnection,  ByRef CdGrupoContaAReceber As Integer) As Data.Common.DbCommand
        Dim cmd As SqlCommand
        Dim SQL As String = GrupoContaAReceberDALSQL._consultarSQLDelete()
        cmd = New SqlCommand(SQL, DirectCast(conexao, SqlConnection))
        cmd.Parameters.Add("@Cd_GrupoContaAReceber", System.Data.SqlDbType.Int, 10, "Cd_GrupoContaAReceber")
        Return cmd
    End Function

    ''' <summary>
    ''' Declares only the code parameter, which _atualizarCheckSumDeRegistroPAF then fills.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim cmd As SqlCommand
        Dim SQL As String = GrupoContaAReceberDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        cmd = New SqlCommand(SQL, DirectCast(conexao, SqlConnection))
        cmd.Parameters.Add("@Cd_GrupoContaAReceber", System.Data.SqlDbType.Int, 10, "Cd_GrupoContaAReceber")
        Return cmd
    End Function

    ''' <summary>
    ''' Casts the connection to SqlConnection like the other helpers, so a connection of any other
    ''' provider raises InvalidCastException.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim cmd As Data.Common.DbCommand
        Dim SQL As String = GrupoContaAReceberDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        cmd = New SqlCommand(SQL, DirectCast(conexao, SqlConnection))
        Return cmd
    End Function

#End Region

End Class
