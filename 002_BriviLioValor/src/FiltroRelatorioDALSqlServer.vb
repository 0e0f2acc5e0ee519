' Implements SQL Server data access for report filter records: lookups, an existence test, insert,
' update, delete, the next identifier, and record and table checksum maintenance. Each method
' takes the BancoDeDados holder and builds a SqlCommand on its Conexao. The SQL text comes from
' FiltroRelatorioDALSQL; the method binds parameters and runs the command directly, so the
' connection's open state and any transaction belong to the caller. Insert, update, delete and the
' record checksum use the small command builders at the end of the class, which declare typed
' parameters for the interface methods to fill from a FiltroRelatorioBO or a code. SQL Server
' errors are rethrown as ExecuteSqlException, with text built from the failing command.
Imports System.Data.SqlClient
Imports Newtonsoft.Json.Linq

Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor
Imports BriviLio.Valor.Controlador


Public Class FiltroRelatorioDALSqlServer
    Implements IFiltroRelatorioDAL

#Region "Métodos de Consulta"

    ''' <summary>
    ''' Returns an open reader filtered by any mix of code, description and name. The caller owns
    ''' the reader and must close it. While it is open, the same SqlConnection cannot run another
    ''' command unless multiple active result sets are enabled on it.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, Optional ByVal CdFiltroRelatorio As Integer = 0, Optional ByVal DsFiltroRelatorio As String = "", Optional ByVal NmFiltroRelatorio As String = "") As System.Data.Common.DbDataReader Implements IFiltroRelatorioDAL._consultar
        Dim leitor As SqlDataReader
        ' The SQL text is built from the same three arguments, so each placeholder it emits needs
        ' a matching parameter below; a placeholder left without a parameter makes the execution
        ' fail.
        Dim Sql As String = FiltroRelatorioDALSQL._consultarSQLSelect(CdFiltroRelatorio, DsFiltroRelatorio, NmFiltroRelatorio)
        Dim cmd As New SqlCommand(Sql, CType(BDados.Conexao, SqlConnection))

        ' For an Integer, Nothing is 0, so a code of 0 adds no parameter and means "no code
        ' filter". For example, the arguments (0, "  ", "Vendas") bind only @NmFiltroRelatorio,
        ' because the blank description trims to empty.
        If CdFiltroRelatorio <> Nothing Then
            With cmd
                .Parameters.Add("@CdFiltroRelatorio", SqlDbType.Int)
                .Parameters("@CdFiltroRelatorio").Value = CdFiltroRelatorio
            End With
        End If
        If DsFiltroRelatorio.Trim <> "" Then
            With cmd
                .Parameters.Add("@DsFiltroRelatorio", SqlDbType.VarChar)
                .Parameters("@DsFiltroRelatorio").Value = DsFiltroRelatorio
            End With
        End If
        If NmFiltroRelatorio.Trim <> "" Then
            With cmd
                .Parameters.Add("@NmFiltroRelatorio", SqlDbType.VarChar)
                .Parameters("@NmFiltroRelatorio").Value = NmFiltroRelatorio
            End With
        End If

        Try
            leitor = cmd.ExecuteReader()
            Return leitor
        Catch ex As System.Data.SqlClient.SqlException
            ' The SqlException is wrapped so its message carries details taken from the command
            ' through ParaString.MergeSqlEParametro; the original error is kept as the inner
            ' exception.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads the filter identified by the code, with the same reader ownership as _consultar; a
    ''' code of 0 binds no parameter.
    ''' </summary>
    Private Function _obter(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef CdFiltroRelatorio As Integer) As System.Data.Common.DbDataReader Implements IFiltroRelatorioDAL._obter
        Dim leitor As SqlDataReader
        Dim Sql As String = FiltroRelatorioDALSQL._obterSQLSelect(CdFiltroRelatorio)
        Dim cmd As New SqlCommand(Sql, CType(BDados.Conexao, SqlConnection))

        ' Zero is again the "absent" value here, so the SQL text produced for a code of 0 must not
        ' expect @CdFiltroRelatorio.
        If CdFiltroRelatorio <> Nothing Then
            With cmd
                .Parameters.Add("@CdFiltroRelatorio", SqlDbType.Int)
                .Parameters("@CdFiltroRelatorio").Value = CdFiltroRelatorio
            End With
        End If

        Try
            leitor = cmd.ExecuteReader()
            Return leitor
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Métodos de manutenção"

    ''' <summary>
    ''' Inserts a record through the pre-typed command from _consultarComandoIncluir. Each unset
    ''' property is sent as DBNull so the column gets SQL NULL, and a code of 0 is also sent as NULL
    ''' rather than as 0.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef FiltroRelatorioBO As Valor.FiltroRelatorioBO) Implements IFiltroRelatorioDAL._incluir
        Dim cmd As System.Data.Common.DbCommand
        cmd = Me._consultarComandoIncluir(BDados.Conexao)
        With FiltroRelatorioBO
            If .CdFiltroRelatorio <> Nothing Then
                cmd.Parameters("@Cd_FiltroRelatorio").Value = .CdFiltroRelatorio
            Else
                cmd.Parameters("@Cd_FiltroRelatorio").Value = Convert.DBNull
            End If
            If .DsFiltroRelatorio IsNot Nothing Then
                cmd.Parameters("@Ds_FiltroRelatorio").Value = .DsFiltroRelatorio
            Else
                cmd.Parameters("@Ds_FiltroRelatorio").Value = Convert.DBNull
            End If
            ' IcSincronizado is tested with IsDBNull rather than against Nothing, so only a DBNull
            ' value becomes NULL; any other value, including False, is sent as it is.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NmFiltroRelatorio IsNot Nothing Then
                cmd.Parameters("@Nm_FiltroRelatorio").Value = .NmFiltroRelatorio
            Else
                cmd.Parameters("@Nm_FiltroRelatorio").Value = Convert.DBNull
            End If
        End With
        Try
            cmd.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Updates a record using exactly the same four bindings as _incluir, against the update text;
    ''' a change to one binding rule should be made in both methods so inserts and updates treat
    ''' missing values alike.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef FiltroRelatorioBO As Valor.FiltroRelatorioBO) Implements IFiltroRelatorioDAL._alterar
        Dim cmd As System.Data.Common.DbCommand
        cmd = Me._consultarComandoAtualizar(BDados.Conexao)
        With FiltroRelatorioBO
            If .CdFiltroRelatorio <> Nothing Then
                cmd.Parameters("@Cd_FiltroRelatorio").Value = .CdFiltroRelatorio
            Else
                cmd.Parameters("@Cd_FiltroRelatorio").Value = Convert.DBNull
            End If
            If .DsFiltroRelatorio IsNot Nothing Then
                cmd.Parameters("@Ds_FiltroRelatorio").Value = .DsFiltroRelatorio
            Else
                cmd.Parameters("@Ds_FiltroRelatorio").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NmFiltroRelatorio IsNot Nothing Then
                cmd.Parameters("@Nm_FiltroRelatorio").Value = .NmFiltroRelatorio
            Else
                cmd.Parameters("@Nm_FiltroRelatorio").Value = Convert.DBNull
            End If
        End With
        Try
            cmd.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by code. Unlike the query methods, the value is always assigned, so a code of 0 is
    ''' sent as a real 0 and not omitted.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef CdFiltroRelatorio As Integer) Implements IFiltroRelatorioDAL._excluir
        Dim cmd As System.Data.Common.DbCommand
        ' The command arrives with @Cd_FiltroRelatorio already declared but empty; the next line
        ' supplies its value.
        cmd = Me._consultarComandoExcluir(BDados.Conexao, CdFiltroRelatorio)
        cmd.Parameters("@Cd_FiltroRelatorio").Value = CdFiltroRelatorio

        Try
            cmd.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Runs the existence query for one code; a code of 0 adds no parameter, as in _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef CdFiltroRelatorio As Integer) As Boolean Implements IFiltroRelatorioDAL._existe
        Dim Sql As String = FiltroRelatorioDALSQL._existeSQLSelect(CdFiltroRelatorio)
        Dim cmd As New SqlCommand(Sql, CType(BDados.Conexao, SqlConnection))
        Dim Ret As String

        If CdFiltroRelatorio <> Nothing Then
            With cmd
                .Parameters.Add("@CdFiltroRelatorio", SqlDbType.Int)
                .Parameters("@CdFiltroRelatorio").Value = CdFiltroRelatorio
            End With
        End If

        Try
            ' The scalar is stored as a String. Under Visual Basic string comparison a Nothing
            ' result, as when no row comes back, equals String.Empty, so the method returns True
            ' only when the query yields non-empty text.
            Ret = cmd.ExecuteScalar()
            If Ret <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the identifier query's scalar, converted implicitly to Integer; a Nothing result
    ''' converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados) As Integer Implements IFiltroRelatorioDAL._consultarIdentificador
        Dim Sql As String = FiltroRelatorioDALSQL._consultarSQLSelectIdentificador()
        Dim com As New SqlClient.SqlCommand(Sql, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        Try
            Return com.ExecuteScalar()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(com, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads one integer for the given code; a code of 0 binds no parameter.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef CdFiltroRelatorio As Integer) As Integer Implements IFiltroRelatorioDAL._obterNoCheckSum
        Dim Sql As String = FiltroRelatorioDALSQL._obterNoCheckSumSQLSelect(CdFiltroRelatorio)
        Dim cmd As New SqlCommand(Sql, CType(BDados.Conexao, SqlConnection))

        If CdFiltroRelatorio <> Nothing Then
            With cmd
                .Parameters.Add("@CdFiltroRelatorio", SqlDbType.Int)
                .Parameters("@CdFiltroRelatorio").Value = CdFiltroRelatorio
            End With
        End If

        Try
            ' The scalar is fetched once to test for DBNull and, when it is not null, fetched
            ' again for the value returned, so the query runs twice on this path. A DBNull result
            ' returns Nothing, which as an Integer is 0.
            If IsDBNull(cmd.ExecuteScalar()) Then
                Return Nothing
            Else
                Return cmd.ExecuteScalar()
            End If

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the record checksum command for the filter's code only, using the single-parameter
    ''' command from _obterComandoCheckSumDeRegistroPAF; a code of 0 is bound as DBNull.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef FiltroRelatorioBO As FiltroRelatorioBO) Implements IFiltroRelatorioDAL._atualizarCheckSumDeRegistroPAF
        Dim cmd As System.Data.Common.DbCommand
        cmd = Me._obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With FiltroRelatorioBO
            If .CdFiltroRelatorio <> Nothing Then
                cmd.Parameters("@Cd_FiltroRelatorio").Value = .CdFiltroRelatorio
            Else
                cmd.Parameters("@Cd_FiltroRelatorio").Value = Convert.DBNull
            End If
        End With
        Try
            cmd.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-level checksum command, which takes no parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IFiltroRelatorioDAL._atualizarCheckSumDeTabelaPAF
        Dim cmd As System.Data.Common.DbCommand
        cmd = Me._obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the scalar compares equal to 0; any other number leaves retorno
    ''' False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IFiltroRelatorioDAL._validarCheckSumDeTabelaPAF
        Dim Sql As String = FiltroRelatorioDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim cmd As New SqlCommand(Sql, CType(BDados.Conexao, SqlConnection))
        Dim retorno As Boolean = False

        Try
            If cmd.ExecuteScalar() = 0 Then
                retorno = True
            End If
            Return retorno

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef FiltroRelatorioBO As FiltroRelatorioBO) As Boolean Implements IFiltroRelatorioDAL._validarCheckSumDeRegistroPAF
        Dim Sql As String = FiltroRelatorioDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim cmd As New SqlCommand(Sql, CType(BDados.Conexao, SqlConnection))
        Dim retorno As Boolean
        With FiltroRelatorioBO
            If .CdFiltroRelatorio <> Nothing Then
                cmd.Parameters.Add("@Cd_FiltroRelatorio", SqlDbType.Int)
                cmd.Parameters("@Cd_FiltroRelatorio").Value = .CdFiltroRelatorio
            End If
        End With
        Try
            If cmd.ExecuteScalar() = 0 Then
                retorno = True
            End If
            Return retorno

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim SQL As String = FiltroRelatorioDALSQL._consultarSQLInsert()
        Dim comm As New System.Data.SqlClient.SqlCommand(SQL, CType(conexao, SqlClient.SqlConnection))

        comm.Parameters.Add("@Cd_FiltroRelatorio", SqlDbType.Int, 10, "Cd_FiltroRelatorio")
        comm.Parameters.Add("@Ds_FiltroRelatorio", SqlDbType.VarChar, 200, "Ds_FiltroRelatorio")
        comm.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comm.Parameters.Add("@Nm_FiltroRelatorio", SqlDbType.VarChar, 50, "Nm_FiltroRelatorio")
        Return comm

    End Function

    ''' <summary>
    ''' Mirrors _consultarComandoIncluir for the update text. The names, types and sizes here must
    ''' stay aligned with the bindings in _alterar, which look parameters up by name and fail on a
    ''' missing one.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim SQL As String = FiltroRelatorioDALSQL._consultarSQLUpdate()
        Dim comm As New System.Data.SqlClient.SqlCommand(SQL, CType(conexao, SqlClient.SqlConnection))

        comm.Parameters.Add("@Cd_FiltroRelatorio", SqlDbType.Int, 10, "Cd_FiltroRelatorio")
        comm.Parameters.Add("@Ds_FiltroRelatorio", SqlDbType.VarChar, 200, "Ds_FiltroRelatorio")
        comm.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comm.Parameters.Add("@Nm_FiltroRelatorio", SqlDbType.VarChar, 50, "Nm_FiltroRelatorio")
        Return comm

    End Function

    ''' <summary>
    ''' Declares only the code parameter and leaves it empty; _excluir assigns its value after this
    ''' returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdFiltroRelatorio As Integer) As System.Data.Common.DbCommand
        Dim SQL As String = FiltroRelatorioDALSQL._consultarSQLDelete()
        Dim comm As New System.Data.SqlClient.SqlCommand(SQL, CType(conexao, SqlClient.SqlConnection))

        comm.Parameters.Add("@Cd_FiltroRelatorio", SqlDbType.Int, 10, "Cd_FiltroRelatorio")
        Return comm

    End Function

    ''' <summary>
    ''' Prepares the record checksum command with only the code parameter declared;
    ''' _atualizarCheckSumDeRegistroPAF fills it from the FiltroRelatorioBO.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim SQL As String = FiltroRelatorioDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim comm As New System.Data.SqlClient.SqlCommand(SQL, CType(conexao, SqlClient.SqlConnection))
        comm.Parameters.Add("@Cd_FiltroRelatorio", SqlDbType.Int, 10, "Cd_FiltroRelatorio")
        Return comm
    End Function

    ''' <summary>
    ''' Wraps the table checksum text in a command with no parameters, so that text must contain no
    ''' placeholders.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim SQL As String = FiltroRelatorioDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim comm As New System.Data.SqlClient.SqlCommand(SQL, CType(conexao, SqlClient.SqlConnection))

        Return comm
    End Function

#End Region

End Class
