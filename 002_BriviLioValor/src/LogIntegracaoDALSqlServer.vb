' Reads and writes integration log records in SQL Server through the ILogIntegracaoDAL contract.
' The SQL text comes from LogIntegracaoDALSQL, and every command runs on the connection held by
' the BancoDeDados passed in. Read methods return open data readers or scalar values. Insert,
' update and delete first get a command with its parameters declared by the private
' _consultarComando* builders, then fill the values from a LogIntegracaoBO or an id. Each
' SqlException is rethrown as ExecuteSqlException, whose message is merged from the failing
' command and the SQL error.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

Public Class LogIntegracaoDALSqlServer
    Implements ILogIntegracaoDAL
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal IdIntegracao As Integer = 0) As Data.Common.DbDataReader Implements ILogIntegracaoDAL._consultar
        Dim SQL As String = LogIntegracaoDALSQL._consultarSQLSelect(IdIntegracao)
        Dim cmd As New SqlCommand(SQL, CType(BDados.Conexao, SqlClient.SqlConnection))
        If IdIntegracao <> 0 Then
            With cmd
                .Parameters.Add("@IdIntegracao", SqlDbType.Int)
                .Parameters("@IdIntegracao").Value = IdIntegracao
            End With
        End If
        Try
            ' The reader stays open after return, and the caller must close it. Under default
            ' SqlClient settings, other commands on the same connection fail until it is closed.
            Return cmd.ExecuteReader
        Catch SqlEx As SqlException
            ' The merged text carries the command's SQL and parameters into the exception message,
            ' and the original SqlException is kept as the inner exception.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, SqlEx), SqlEx)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function
    ''' <summary>
    ''' Works the same way as _consultar, but builds its SQL with _obterSQLSelect. The ByRef id is
    ''' only read, never changed.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef IdIntegracao As Integer) As Data.Common.DbDataReader Implements ILogIntegracaoDAL._obter
        Dim SQL As String = LogIntegracaoDALSQL._obterSQLSelect(IdIntegracao)
        Dim cmd As New SqlCommand(SQL, CType(BDados.Conexao, SqlClient.SqlConnection))
        If IdIntegracao <> 0 Then
            With cmd
                .Parameters.Add("@IdIntegracao", SqlDbType.Int)
                .Parameters("@IdIntegracao").Value = IdIntegracao
            End With
        End If
        Try
            Return cmd.ExecuteReader
        Catch SqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, SqlEx), SqlEx)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function
    ''' <summary>
    ''' Fills the insert command's five parameters from the business object, then runs it. A missing
    ''' value is sent as database NULL instead of being left unset.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef LogIntegracaoBO As LogIntegracaoBO) Implements ILogIntegracaoDAL._incluir
        Dim cmd As Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With LogIntegracaoBO
            If Not .DsChave Is Nothing Then
                cmd.Parameters.Item("@Ds_Chave").Value = .DsChave
            Else
                cmd.Parameters.Item("@Ds_Chave").Value = Convert.DBNull
            End If
            If Not .DsEvento Is Nothing Then
                cmd.Parameters.Item("@Ds_Evento").Value = .DsEvento
            Else
                cmd.Parameters.Item("@Ds_Evento").Value = Convert.DBNull
            End If
            ' For a Date, Nothing is the type's default value, so an unset sync time is written as
            ' NULL, not as that default date.
            If .HrSincronizacao <> Nothing Then
                cmd.Parameters.Item("@Hr_Sincronizacao").Value = .HrSincronizacao
            Else
                cmd.Parameters.Item("@Hr_Sincronizacao").Value = Convert.DBNull
            End If
            ' For an Integer, Nothing equals 0, so an IdIntegracao of 0 is stored as NULL. For
            ' example, 0 becomes DBNull and 7 is sent as 7.
            If .IdIntegracao <> Nothing Then
                cmd.Parameters.Item("@Id_Integracao").Value = .IdIntegracao
            Else
                cmd.Parameters.Item("@Id_Integracao").Value = Convert.DBNull
            End If
            If Not .NmTabela Is Nothing Then
                cmd.Parameters.Item("@Nm_Tabela").Value = .NmTabela
            Else
                cmd.Parameters.Item("@Nm_Tabela").Value = Convert.DBNull
            End If
        End With
        Try
            cmd.ExecuteNonQuery()
        Catch SqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, SqlEx), SqlEx)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub
    ''' <summary>
    ''' Uses the same value mapping as _incluir, but with the update command built by
    ''' _consultarComandoAtualizar, so both methods must change together when a column is added.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef LogIntegracaoBO As LogIntegracaoBO) Implements ILogIntegracaoDAL._alterar
        Dim cmd As Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With LogIntegracaoBO
            If Not .DsChave Is Nothing Then
                cmd.Parameters.Item("@Ds_Chave").Value = .DsChave
            Else
                cmd.Parameters.Item("@Ds_Chave").Value = Convert.DBNull
            End If
            If Not .DsEvento Is Nothing Then
                cmd.Parameters.Item("@Ds_Evento").Value = .DsEvento
            Else
                cmd.Parameters.Item("@Ds_Evento").Value = Convert.DBNull
            End If
            If .HrSincronizacao <> Nothing Then
                cmd.Parameters.Item("@Hr_Sincronizacao").Value = .HrSincronizacao
            Else
                cmd.Parameters.Item("@Hr_Sincronizacao").Value = Convert.DBNull
            End If
            If .IdIntegracao <> Nothing Then
                cmd.Parameters.Item("@Id_Integracao").Value = .IdIntegracao
            Else
                cmd.Parameters.Item("@Id_Integracao").Value = Convert.DBNull
            End If
            If Not .NmTabela Is Nothing Then
                cmd.Parameters.Item("@Nm_Tabela").Value = .NmTabela
            Else
                cmd.Parameters.Item("@Nm_Tabela").Value = Convert.DBNull
            End If
        End With
        Try
            cmd.ExecuteNonQuery()
        Catch SqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, SqlEx), SqlEx)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef IdIntegracao As Integer) Implements ILogIntegracaoDAL._excluir
        Dim cmd As Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, IdIntegracao)
        ' The builder only declares @Id_Integracao, so the value has to be set here before the
        ' delete runs.
        cmd.Parameters.Item("@Id_Integracao").Value = IdIntegracao
        Try
            cmd.ExecuteNonQuery()
        Catch SqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, SqlEx), SqlEx)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub
    ''' <summary>
    ''' Returns True when the scalar query yields a non-empty text value.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef IdIntegracao As Integer) As Boolean Implements ILogIntegracaoDAL._existe
        Dim SQL As String = LogIntegracaoDALSQL._existeSQLSelect(IdIntegracao)
        Dim cmd As New SqlCommand(SQL, CType(BDados.Conexao, SqlClient.SqlConnection))
        Dim retorno As String
        If IdIntegracao <> 0 Then
            With cmd
                .Parameters.Add("@IdIntegracao", SqlDbType.Int)
                .Parameters("@IdIntegracao").Value = IdIntegracao
            End With
        End If
        Try
            ' ExecuteScalar returns Nothing when the query has no rows. VB string comparison
            ' treats Nothing as equal to String.Empty, so no rows gives False.
            retorno = cmd.ExecuteScalar
            If retorno <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch SqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, SqlEx), SqlEx)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function
    ''' <summary>
    ''' Returns the first column of the first row from the identifier query, implicitly converted to
    ''' Integer.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ILogIntegracaoDAL._consultarIdentificador
        Dim SQL As String = LogIntegracaoDALSQL._consultarSQLSelectIdentificador()
        Dim cmd As New SqlCommand(SQL, CType(BDados.Conexao, SqlClient.SqlConnection))
        Try
            Return cmd.ExecuteScalar
        Catch SqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, SqlEx), SqlEx)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function
    ''' <summary>
    ''' Returns the query's scalar as an Integer and maps a database NULL to 0.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdIntegracao As Integer) As Integer Implements ILogIntegracaoDAL._obterNoCheckSum
        Dim SQL As String = LogIntegracaoDALSQL._obterNoCheckSumSQLSelect(IdIntegracao)
        Dim cmd As New SqlCommand(SQL, CType(BDados.Conexao, SqlClient.SqlConnection))
        If IdIntegracao <> 0 Then
            With cmd
                .Parameters.Add("@IdIntegracao", SqlDbType.Int)
                .Parameters("@IdIntegracao").Value = IdIntegracao
            End With
        End If
        Try
            ' ExecuteScalar runs here to test for NULL and runs again on the return line, so a
            ' non-null result costs two round trips to the server.
            If IsDBNull(cmd.ExecuteScalar) Then
                Return 0
            Else
                Return cmd.ExecuteScalar
            End If
        Catch SqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, SqlEx), SqlEx)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function
    ''' <summary>
    ''' Declares the insert parameters with their SQL types, maximum sizes and source column names.
    ''' _incluir looks the parameters up by these exact names, so a rename must be made in both
    ''' places.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim SQL As String = LogIntegracaoDALSQL._consultarSQLInsert()
        Dim cmd As New SqlCommand(SQL, CType(conexao, SqlClient.SqlConnection))
        ' For variable-length types, SqlClient sends at most Size characters. A 60-character key
        ' is therefore cut to 50 characters, and a 3-character event code to 2.
        cmd.Parameters.Add("@Ds_Chave", SqlDbType.VarChar, 50, "Ds_Chave")
        cmd.Parameters.Add("@Ds_Evento", SqlDbType.VarChar, 2, "Ds_Evento")
        cmd.Parameters.Add("@Hr_Sincronizacao", SqlDbType.DateTime, 10, "Hr_Sincronizacao")
        cmd.Parameters.Add("@Id_Integracao", SqlDbType.Int, 10, "Id_Integracao")
        cmd.Parameters.Add("@Nm_Tabela", SqlDbType.VarChar, 100, "Nm_Tabela")
        Return cmd
    End Function
    ''' <summary>
    ''' Declares the same parameter set as the insert builder, for the update SQL that _alterar
    ''' fills.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim SQL As String = LogIntegracaoDALSQL._consultarSQLUpdate
        Dim cmd As New SqlCommand(SQL, CType(conexao, SqlClient.SqlConnection))
        cmd.Parameters.Add("@Ds_Chave", SqlDbType.VarChar, 50, "Ds_Chave")
        cmd.Parameters.Add("@Ds_Evento", SqlDbType.VarChar, 2, "Ds_Evento")
        cmd.Parameters.Add("@Hr_Sincronizacao", SqlDbType.DateTime, 10, "Hr_Sincronizacao")
        cmd.Parameters.Add("@Id_Integracao", SqlDbType.Int, 10, "Id_Integracao")
        cmd.Parameters.Add("@Nm_Tabela", SqlDbType.VarChar, 100, "Nm_Tabela")
        Return cmd
    End Function
    Private Function _consultarComandoExcluir(ByRef conexao As Data.Common.DbConnection, ByRef IdIntegracao As Integer) As Data.Common.DbCommand
        Dim SQL As String = LogIntegracaoDALSQL._consultarSQLDelete
        Dim cmd As New SqlCommand(SQL, CType(conexao, SqlClient.SqlConnection))
        cmd.Parameters.Add("@Id_Integracao", SqlDbType.Int, 10, "Id_Integracao")
        Return cmd
    End Function
End Class
