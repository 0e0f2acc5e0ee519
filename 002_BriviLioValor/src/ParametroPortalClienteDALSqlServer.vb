' Reads and writes portal client parameter rows on SQL Server, keyed by a person-user code, over
' the open connection held by a BancoDeDados instance. The SQL text comes from
' ParametroPortalClienteDALSQL. Each method wraps that text in a SqlCommand, binds its values as
' parameters and executes it. Inserts and updates use the same three parameters, which the
' _consultarComando helpers declare before values are set. Every SqlException is rethrown as
' ExecuteSqlException, with a message that Conversor.ParaString.MergeSqlEParametro builds from the
' command and the error, so callers see one failure type for database errors.
Option Explicit On
Option Strict On

Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

''' <summary>
''' The interface members are implemented as Private methods, so callers can reach them only through
''' an IParametroPortalClienteDAL reference, never directly on this class.
''' </summary>
Public Class ParametroPortalClienteDALSqlServer
    Implements IParametroPortalClienteDAL

    ''' <summary>
    ''' The caller owns the returned reader and must close it. On a SqlConnection without multiple
    ''' active result sets, no other command can run on that connection while the reader is open.
    ''' The three filters treat 0 and an empty string as "not given".
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal IdConexaoControlador As Integer = 0, Optional ByVal NmApelidoPortalCliente As String = "") As System.Data.Common.DbDataReader Implements IParametroPortalClienteDAL._consultar

        ' The same arguments decide both the SQL text and which parameters are added below, so the
        ' two must agree. A placeholder in the text with no matching parameter makes SQL Server
        ' reject the command.
        Dim _contaDALConsulta As String = ParametroPortalClienteDALSQL._consultarSQLSelect(CdPessoaUsuaria, IdConexaoControlador, NmApelidoPortalCliente)

        Dim cmd As New System.Data.SqlClient.SqlCommand(_contaDALConsulta, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        ' A zero user code means no user filter, so no parameter is added.
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If IdConexaoControlador <> 0 Then
            With cmd
                .Parameters.Add("@IdConexaoControlador", SqlDbType.Int)
                .Parameters("@IdConexaoControlador").Value = IdConexaoControlador
            End With
        End If

        ' Because of the Trim, a nickname of only spaces counts as absent, yet an accepted value
        ' is sent untrimmed. Passing Nothing throws here, so callers should rely on the
        ' empty-string default instead.
        If NmApelidoPortalCliente.Trim() <> "" Then
            With cmd
                ' No size is given, so SqlClient infers the size from the length of the value.
                .Parameters.Add("@NmApelidoPortalCliente", SqlDbType.VarChar)
                .Parameters("@NmApelidoPortalCliente").Value = NmApelidoPortalCliente
            End With
        End If

        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Follows the same flow as _consultar with only the user-code key, and the caller must close
    ''' the returned reader.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader Implements IParametroPortalClienteDAL._obter

        Dim _contaDALConsulta As String = ParametroPortalClienteDALSQL._obterSQLSelect(CdPessoaUsuaria)

        Dim cmd As New System.Data.SqlClient.SqlCommand(_contaDALConsulta, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds the insert command, copies the business object onto its three parameters and executes
    ''' it once. A zero user code is stored as NULL and a missing nickname as an empty string, so
    ''' this method never writes NULL to the nickname column.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ParametroPortalClienteBO As ParametroPortalClienteBO) Implements IParametroPortalClienteDAL._incluir

        Dim cmd As System.Data.Common.DbCommand

        With BDados
            cmd = _consultarComandoIncluir(.Conexao)
        End With

        With ParametroPortalClienteBO
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            ' The connection id is sent as NULL only when the object's value is DBNull.
            If Not IsDBNull(.IdConexaoControlador) Then
                cmd.Parameters("@Id_ConexaoControlador").Value = .IdConexaoControlador
            Else
                cmd.Parameters("@Id_ConexaoControlador").Value = Convert.DBNull
            End If

            If .NmApelidoPortalCliente IsNot Nothing Then
                cmd.Parameters("@Nm_ApelidoPortalCliente").Value = .NmApelidoPortalCliente
            Else
                cmd.Parameters("@Nm_ApelidoPortalCliente").Value = String.Empty
            End If

        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Mirrors _incluir but uses the update statement. The null and empty-string mapping is
    ''' identical, so a row written by either method reads back the same way.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ParametroPortalClienteBO As ParametroPortalClienteBO) Implements IParametroPortalClienteDAL._alterar

        Dim cmd As System.Data.Common.DbCommand

        With BDados
            cmd = _consultarComandoAtualizar(.Conexao)
        End With

        With ParametroPortalClienteBO
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IdConexaoControlador) Then
                cmd.Parameters("@Id_ConexaoControlador").Value = .IdConexaoControlador
            Else
                cmd.Parameters("@Id_ConexaoControlador").Value = Convert.DBNull
            End If

            If .NmApelidoPortalCliente IsNot Nothing Then
                cmd.Parameters("@Nm_ApelidoPortalCliente").Value = .NmApelidoPortalCliente
            Else
                cmd.Parameters("@Nm_ApelidoPortalCliente").Value = String.Empty
            End If

        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Deletes by user code. Unlike _incluir, a zero code is sent as zero rather than as NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) Implements IParametroPortalClienteDAL._excluir

        Dim cmd As System.Data.Common.DbCommand

        With BDados
            cmd = _consultarComandoExcluir(.Conexao, CdPessoaUsuaria)
        End With

        ' The helper only declares this parameter, so its value has to be assigned here.
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Reports whether the existence query returned a non-empty first value. ExecuteScalar yields
    ''' Nothing when no rows match, and in VB Nothing compares equal to String.Empty, so an empty
    ''' result gives False.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IParametroPortalClienteDAL._existe

        Dim _contaDALExisteConsulta As String = ParametroPortalClienteDALSQL._existeSQLSelect(CdPessoaUsuaria)

        Dim cmd As New System.Data.SqlClient.SqlCommand(_contaDALExisteConsulta, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        ' A zero code skips the parameter, which matches the text built from the same value.
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Dim _result As String = CType(cmd.ExecuteScalar, String)
            If _result <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the identifier query with no parameters and converts its scalar to Integer. CInt of
    ''' Nothing, which is what a query with no rows returns, gives 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IParametroPortalClienteDAL._consultarIdentificador

        Dim _contaDALSelectIdentificadorFinal As String = ParametroPortalClienteDALSQL._consultarSQLSelectIdentificador()

        Dim cmd As New System.Data.SqlClient.SqlCommand(_contaDALSelectIdentificadorFinal, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        Try
            Return CInt(cmd.ExecuteScalar)
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the query's scalar as an Integer, with a DBNull result mapped to 0.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Integer Implements IParametroPortalClienteDAL._obterNoCheckSum

        Dim _contaDALConsulta As String = ParametroPortalClienteDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria)

        Dim cmd As New System.Data.SqlClient.SqlCommand(_contaDALConsulta, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' The query executes once for this DBNull test and again to read the value, so it runs
            ' twice whenever the result is not null.
            If IsDBNull(cmd.ExecuteScalar) Then
                Return 0
            Else
                Return CInt(cmd.ExecuteScalar)
            End If
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Declares the insert parameters along with source column names, which matter only when the
    ''' command is used by a data adapter. _incluir sets the values afterwards.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim _contaDALSQLInsert As String = ParametroPortalClienteDALSQL._consultarSQLInsert()

        Dim cmd As New System.Data.SqlClient.SqlCommand(_contaDALSQLInsert, DirectCast(conexao, System.Data.SqlClient.SqlConnection))
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Id_ConexaoControlador", SqlDbType.Int, 10, "Id_ConexaoControlador")
        ' The size of 10 on this VarChar parameter limits the nickname sent to 10 characters, and
        ' SqlClient truncates longer values.
        cmd.Parameters.Add("@Nm_ApelidoPortalCliente", SqlDbType.VarChar, 10, "Nm_ApelidoPortalCliente")
        Return cmd
    End Function

    ''' <summary>
    ''' Declares the same parameter set as the insert command, so _alterar fills it exactly the way
    ''' _incluir fills the insert.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim _contaDALSQLUpdate As String = ParametroPortalClienteDALSQL._consultarSQLUpdate()

        Dim cmd As New System.Data.SqlClient.SqlCommand(_contaDALSQLUpdate, DirectCast(conexao, System.Data.SqlClient.SqlConnection))
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Id_ConexaoControlador", SqlDbType.Int, 10, "Id_ConexaoControlador")
        cmd.Parameters.Add("@Nm_ApelidoPortalCliente", SqlDbType.VarChar, 10, "Nm_ApelidoPortalCliente")
        Return cmd
    End Function

    ''' <summary>
    ''' The user-code argument is not bound here, and _excluir assigns its value after this method
    ''' returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbCommand

        Dim _contaDALSQLDelete As String = ParametroPortalClienteDALSQL._consultarSQLDelete()

        Dim cmd As New System.Data.SqlClient.SqlCommand(_contaDALSQLDelete, DirectCast(conexao, System.Data.SqlClient.SqlConnection))
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Return cmd
    End Function

End Class
