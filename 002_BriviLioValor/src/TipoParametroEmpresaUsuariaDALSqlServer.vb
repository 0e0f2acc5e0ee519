' Reads and writes "TipoParametroEmpresaUsuaria" rows in SQL Server through the connection held by
' the caller's BancoDeDados, taking the SQL text from TipoParametroEmpresaUsuariaDALSQL. The query
' methods add a typed parameter only when a filter has a value, and the builder gets the same
' arguments, so its text and the parameters bound here must agree. Insert, update and delete first
' get a command from one of the private factories at the end, which declare named, sized
' parameters, and then fill in values from the business object. Each SqlException is rethrown as
' ExecuteSqlException, with a message that Conversor.ParaString.MergeSqlEParametro builds from the
' command and the error. Other exceptions go on unchanged.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

Public Class TipoParametroEmpresaUsuariaDALSqlServer
    Implements ITipoParametroEmpresaUsuariaDAL

    ''' <summary>
    ''' Zero and a blank name both mean "no filter". The builder gets the same values, so its WHERE
    ''' clause must use only the parameters added below, or SQL Server reports an undeclared
    ''' variable.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados,
                                Optional CdTipoParametroEmpresaUsuaria As Integer = 0,
                                Optional NmTipoParametroEmpresaUsuaria As String = "") As DbDataReader Implements ITipoParametroEmpresaUsuariaDAL._consultar
        Dim dataReader As SqlDataReader
        Dim SQL As String = TipoParametroEmpresaUsuariaDALSQL._consultarSQLSelect(CdTipoParametroEmpresaUsuaria, NmTipoParametroEmpresaUsuaria)
        Dim comando As New SqlCommand(SQL, BDados.Conexao)
        If CdTipoParametroEmpresaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdTipoParametroEmpresaUsuaria", SqlDbType.Int)
                .Parameters("@CdTipoParametroEmpresaUsuaria").Value = CdTipoParametroEmpresaUsuaria
            End With
        End If
        ' The name is trimmed, so a name of only spaces counts as blank and adds no parameter.
        If NmTipoParametroEmpresaUsuaria.Trim <> "" Then
            With comando
                .Parameters.Add("@NmTipoParametroEmpresaUsuaria", SqlDbType.VarChar)
                .Parameters("@NmTipoParametroEmpresaUsuaria").Value = NmTipoParametroEmpresaUsuaria
            End With
        End If
        Try
            ' The reader comes back open on the shared connection, and the caller must read and
            ' close it before running another command there.
            dataReader = comando.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
        Return dataReader
    End Function

    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdTipoParametroEmpresaUsuaria As Integer) As DbDataReader Implements ITipoParametroEmpresaUsuariaDAL._obter
        Dim dataReader As SqlDataReader
        Dim SQL As String = TipoParametroEmpresaUsuariaDALSQL._obterSQLSelect(CdTipoParametroEmpresaUsuaria)
        Dim comando As New SqlCommand(SQL, BDados.Conexao)
        If CdTipoParametroEmpresaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdTipoParametroEmpresaUsuaria", SqlDbType.Int)
                .Parameters("@CdTipoParametroEmpresaUsuaria").Value = CdTipoParametroEmpresaUsuaria
            End With
        End If
        Try
            dataReader = comando.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
        Return dataReader
    End Function

    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoParametroEmpresaUsuariaBO As TipoParametroEmpresaUsuariaBO) Implements ITipoParametroEmpresaUsuariaDAL._incluir
        Dim comando As DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With TipoParametroEmpresaUsuariaBO
            ' A code of 0 is sent as database NULL rather than 0. For example, a BO with code 0
            ' and name Nothing binds @Cd_ to DBNull and @Nm_ to "".
            If .CdTipoParametroEmpresaUsuaria <> 0 Then
                comando.Parameters("@Cd_TipoParametroEmpresaUsuaria").Value = .CdTipoParametroEmpresaUsuaria
            Else
                comando.Parameters("@Cd_TipoParametroEmpresaUsuaria").Value = Convert.DBNull
            End If
            ' A Nothing name becomes an empty string, so this method never sends NULL for the name
            ' column.
            If .NmTipoParametroEmpresaUsuaria IsNot Nothing Then
                comando.Parameters("@Nm_TipoParametroEmpresaUsuaria").Value = .NmTipoParametroEmpresaUsuaria
            Else
                comando.Parameters("@Nm_TipoParametroEmpresaUsuaria").Value = String.Empty
            End If
        End With
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Maps values the same way as _incluir: code 0 becomes NULL and a Nothing name becomes "". The
    ''' update SQL decides which row the code selects.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoParametroEmpresaUsuariaBO As TipoParametroEmpresaUsuariaBO) Implements ITipoParametroEmpresaUsuariaDAL._alterar
        Dim comando As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With TipoParametroEmpresaUsuariaBO
            If .CdTipoParametroEmpresaUsuaria <> 0 Then
                comando.Parameters("@Cd_TipoParametroEmpresaUsuaria").Value = .CdTipoParametroEmpresaUsuaria
            Else
                comando.Parameters("@Cd_TipoParametroEmpresaUsuaria").Value = Convert.DBNull
            End If
            If .NmTipoParametroEmpresaUsuaria IsNot Nothing Then
                comando.Parameters("@Nm_TipoParametroEmpresaUsuaria").Value = .NmTipoParametroEmpresaUsuaria
            Else
                comando.Parameters("@Nm_TipoParametroEmpresaUsuaria").Value = String.Empty
            End If
        End With
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The factory only declares the parameter, so its value has to be set here before execution.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdTipoParametroEmpresaUsuaria As Integer) Implements ITipoParametroEmpresaUsuariaDAL._excluir
        Dim comando As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdTipoParametroEmpresaUsuaria)
        comando.Parameters("@Cd_TipoParametroEmpresaUsuaria").Value = CdTipoParametroEmpresaUsuaria
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the builder's query returns a non-empty first column in its first row.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdTipoParametroEmpresaUsuaria As Integer) As Boolean Implements ITipoParametroEmpresaUsuariaDAL._existe
        Dim comando As SqlCommand
        Dim SQL As String = TipoParametroEmpresaUsuariaDALSQL._existeSQLSelect(CdTipoParametroEmpresaUsuaria)
        comando = New SqlCommand(SQL, BDados.Conexao)
        Dim retorno As String
        If CdTipoParametroEmpresaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdTipoParametroEmpresaUsuaria", SqlDbType.Int)
                .Parameters("@CdTipoParametroEmpresaUsuaria").Value = CdTipoParametroEmpresaUsuaria
            End With
        End If
        Try
            ' ExecuteScalar gives Nothing when no row comes back, and CStr keeps it Nothing. In
            ' VB, Nothing compares equal to String.Empty, so no row yields False, while a scalar
            ' of 5 becomes "5" and yields True.
            retorno = CStr(comando.ExecuteScalar)
            If retorno <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the scalar from the identifier query as an Integer. If no row comes back,
    ''' CInt(Nothing) gives 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITipoParametroEmpresaUsuariaDAL._consultarIdentificador
        Dim SQL As String = TipoParametroEmpresaUsuariaDALSQL._consultarSQLSelectIdentificador
        Dim comando As New SqlCommand(SQL, BDados.Conexao)
        Dim ultimoID As Integer
        Try
            ultimoID = CInt(comando.ExecuteScalar)
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
        Return ultimoID
    End Function

    ''' <summary>
    ''' Returns the integer the checksum query produces for the given code, or 0 when that value is
    ''' NULL.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdTipoParametroEmpresaUsuaria As Integer) As Integer Implements ITipoParametroEmpresaUsuariaDAL._obterNoCheckSum

        Dim SQL As String = TipoParametroEmpresaUsuariaDALSQL._obterNoCheckSumSQLSelect(CdTipoParametroEmpresaUsuaria)
        Dim comando As New SqlCommand(SQL, BDados.Conexao)
        If CdTipoParametroEmpresaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdTipoParametroEmpresaUsuaria", SqlDbType.Int)
                .Parameters("@CdTipoParametroEmpresaUsuaria").Value = CdTipoParametroEmpresaUsuaria
            End With
        End If

        Try
            ' The command runs twice: once to test for DBNull and again to read the value. A NULL
            ' result therefore returns 0 without the second run, and otherwise the value comes
            ' from the second run.
            If IsDBNull(comando.ExecuteScalar) Then
                Return 0
            Else
                Return CInt(comando.ExecuteScalar)
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Declares the insert parameters with type and size; the fourth argument names the source
    ''' column for each. Values are filled in by _incluir.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = TipoParametroEmpresaUsuariaDALSQL._consultarSQLInsert
        Dim comando As New SqlCommand(sql, conexao)
        With comando
            .Parameters.Add("@Cd_TipoParametroEmpresaUsuaria", SqlDbType.Int, 10, "Cd_TipoParametroEmpresaUsuaria")
            ' The name is declared as VarChar of size 50, so the insert and update commands bind
            ' it with that length.
            .Parameters.Add("@Nm_TipoParametroEmpresaUsuaria", SqlDbType.VarChar, 50, "Nm_TipoParametroEmpresaUsuaria")
        End With
        Return comando
    End Function

    ''' <summary>
    ''' Declares the same two parameters as the insert factory, since _alterar fills them with
    ''' identical names.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = TipoParametroEmpresaUsuariaDALSQL._consultarSQLUpdate
        Dim comando As New SqlCommand(sql, conexao)
        With comando
            .Parameters.Add("@Cd_TipoParametroEmpresaUsuaria", SqlDbType.Int, 10, "Cd_TipoParametroEmpresaUsuaria")
            .Parameters.Add("@Nm_TipoParametroEmpresaUsuaria", SqlDbType.VarChar, 50, "Nm_TipoParametroEmpresaUsuaria")
        End With
        Return comando
    End Function

    ''' <summary>
    ''' Declares only the code parameter for the delete SQL, and _excluir assigns its value.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdTipoParametroEmpresaUsuaria As Integer) As DbCommand
        Dim sql As String = TipoParametroEmpresaUsuariaDALSQL._consultarSQLDelete
        Dim comando As New SqlCommand(sql, conexao)
        With comando
            .Parameters.Add("@Cd_TipoParametroEmpresaUsuaria", SqlDbType.Int, 10, "Cd_TipoParametroEmpresaUsuaria")
        End With
        Return comando
    End Function

End Class
