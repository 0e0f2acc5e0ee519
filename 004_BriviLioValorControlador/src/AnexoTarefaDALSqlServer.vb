' Data access for task attachments on SQL Server, implementing IAnexoTarefaDAL. Each public
' operation gets SQL text from AnexoTarefaDALSQL, runs it on the open connection in the
' BancoDeDados it receives, and binds values as typed SqlCommand parameters. Insert, update and
' delete get their commands from the builders in the Comandos region, which declare the
' parameters, and then set the values from the business object or id. Every SqlException becomes
' an ExecuteSqlException whose message is built from the command and the error, with the original
' kept as the inner exception.
Imports System.Data.SqlClient
Imports System.Transactions

Public Class AnexoTarefaDALSqlServer

    Implements IAnexoTarefaDAL

    ''' <summary>
    ''' Filters with their default value (0 or Nothing) are skipped, so the SQL text from
    ''' _consultarSQLSelect must name exactly the parameters added below, or SQL Server fails with
    ''' an undeclared or unsupplied parameter. The returned reader holds BDados.Conexao busy until
    ''' the caller closes it.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal IdAnexoTarefa As Integer = 0, _
Optional ByVal HrAnexoTarefaInicial As Date = Nothing, _
Optional ByVal HrAnexoTarefaFinal As Date = Nothing, Optional ByVal IdTarefa As Integer = 0) As System.Data.Common.DbDataReader Implements IAnexoTarefaDAL._consultar

        Dim SQL As String = AnexoTarefaDALSQL._consultarSQLSelect(IdAnexoTarefa, HrAnexoTarefaInicial, HrAnexoTarefaFinal, IdTarefa)
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        If IdAnexoTarefa <> 0 Then
            With Comando
                .Parameters.Add("@IdAnexoTarefa", SqlDbType.Int)
                .Parameters("@IdAnexoTarefa").Value = IdAnexoTarefa
            End With
        End If

        ' A Date equal to Nothing is Date.MinValue (1/1/0001), so the range applies only when both
        ' bounds are set. With only HrAnexoTarefaInicial set, neither parameter is added. And
        ' evaluates both comparisons, which is harmless here.
        If HrAnexoTarefaInicial <> Nothing And HrAnexoTarefaFinal <> Nothing Then
            With Comando
                .Parameters.Add("@HrAnexoTarefaInicial", SqlDbType.DateTime)
                .Parameters.Add("@HrAnexoTarefaFinal", SqlDbType.DateTime)
                .Parameters("@HrAnexoTarefaInicial").Value = HrAnexoTarefaInicial
                .Parameters("@HrAnexoTarefaFinal").Value = HrAnexoTarefaFinal
            End With
        End If

        If IdTarefa <> 0 Then
            With Comando
                .Parameters.Add("@IdTarefa", SqlDbType.Int)
                .Parameters("@IdTarefa").Value = IdTarefa
            End With
        End If


        Try
            Return Comando.ExecuteReader
        Catch ex As SqlException
            ' The SQL and its bound parameters go into the message so the failing statement can be
            ' seen. The SqlException stays as the inner exception.
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' A zero id adds no parameter, matching whatever _obterSQLSelect builds for that id.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef IdAnexoTarefa As Integer) As System.Data.Common.DbDataReader Implements IAnexoTarefaDAL._obter

        Dim SQL As String = AnexoTarefaDALSQL._obterSQLSelect(IdAnexoTarefa)
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        If IdAnexoTarefa <> 0 Then
            With Comando
                .Parameters.Add("@IdAnexoTarefa", SqlDbType.Int)
                .Parameters("@IdAnexoTarefa").Value = IdAnexoTarefa
            End With
        End If

        Try
            Return Comando.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Values are copied from the business object into the parameters declared by
    ''' _consultarComandoIncluir, looked up by name, so each name here must match one added there.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef AnexoTarefaBO As AnexoTarefaBO) Implements IAnexoTarefaDAL._incluir

        Dim Comando As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With AnexoTarefaBO

            If Not IsDBNull(.ByArquivo) Then
                Comando.Parameters("@ByArquivo").Value = .ByArquivo
            Else
                ' ByArquivo is sent as DBNull whenever it already holds DBNull.
                Comando.Parameters("@ByArquivo").Value = Convert.DBNull
            End If

            If .HrAnexoTarefa <> Nothing Then
                Comando.Parameters("@HrAnexoTarefa").Value = .HrAnexoTarefa
            Else
                ' An unset date (Date.MinValue) is stored as NULL rather than year 1, which SQL
                ' DateTime cannot hold anyway.
                Comando.Parameters("@HrAnexoTarefa").Value = Convert.DBNull
            End If

            If .IdAnexoTarefa <> 0 Then
                Comando.Parameters("@IdAnexoTarefa").Value = .IdAnexoTarefa
            Else
                ' Zero counts as "no id" and becomes NULL. For example, IdTarefa = 0 inserts a
                ' NULL task reference, not 0.
                Comando.Parameters("@IdAnexoTarefa").Value = Convert.DBNull
            End If

            If .IdTarefa <> 0 Then
                Comando.Parameters("@IdTarefa").Value = .IdTarefa
            Else
                Comando.Parameters("@IdTarefa").Value = Convert.DBNull
            End If

            If Not .NmArquivo Is Nothing Then
                Comando.Parameters("@NmArquivo").Value = .NmArquivo
            Else
                ' A missing file name is stored as an empty string, not NULL, unlike the other
                ' fields.
                Comando.Parameters("@NmArquivo").Value = String.Empty
            End If
        End With


        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Binds the same five fields by the same rules as _incluir, using the update command. Which
    ''' columns the update changes and which row it targets depend on _consultarSQLUpdate.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef AnexoTarefaBO As AnexoTarefaBO) Implements IAnexoTarefaDAL._alterar

        Dim Comando As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With AnexoTarefaBO

            If Not IsDBNull(.ByArquivo) Then
                Comando.Parameters("@ByArquivo").Value = .ByArquivo
            Else
                Comando.Parameters("@ByArquivo").Value = Convert.DBNull
            End If

            If .HrAnexoTarefa <> Nothing Then
                Comando.Parameters("@HrAnexoTarefa").Value = .HrAnexoTarefa
            Else
                Comando.Parameters("@HrAnexoTarefa").Value = Convert.DBNull
            End If

            If .IdAnexoTarefa <> 0 Then
                Comando.Parameters("@IdAnexoTarefa").Value = .IdAnexoTarefa
            Else
                Comando.Parameters("@IdAnexoTarefa").Value = Convert.DBNull
            End If

            If .IdTarefa <> 0 Then
                Comando.Parameters("@IdTarefa").Value = .IdTarefa
            Else
                Comando.Parameters("@IdTarefa").Value = Convert.DBNull
            End If

            If Not .NmArquivo Is Nothing Then
                Comando.Parameters("@NmArquivo").Value = .NmArquivo
            Else
                Comando.Parameters("@NmArquivo").Value = String.Empty
            End If
        End With

        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef IdAnexoTarefa As Integer) Implements IAnexoTarefaDAL._excluir

        Dim Comando As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, IdAnexoTarefa)
        Comando.Parameters("@IdAnexoTarefa").Value = IdAnexoTarefa

        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' ExecuteScalar returns Nothing when the query yields no row, and CStr(Nothing) is an empty
    ''' string. So no row gives False, and any non-empty first column, for example "1", gives True.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef IdAnexoTarefa As Integer) As Boolean Implements IAnexoTarefaDAL._existe

        Dim SQL As String = AnexoTarefaDALSQL._existeSQLSelect(IdAnexoTarefa)
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        If IdAnexoTarefa <> 0 Then
            With Comando
                .Parameters.Add("@IdAnexoTarefa", SqlDbType.Int)
                .Parameters("@IdAnexoTarefa").Value = IdAnexoTarefa
            End With
        End If

        Try
            Dim retorno As String = CStr(Comando.ExecuteScalar)
            If retorno = String.Empty Then
                Return False
            Else
                Return True
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' The first column of the first row of _consultarSQLSelectIdentificador is converted to
    ''' Integer. If no row comes back, ExecuteScalar returns Nothing and CInt(Nothing) gives 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IAnexoTarefaDAL._consultarIdentificador

        Dim SQL As String = AnexoTarefaDALSQL._consultarSQLSelectIdentificador()
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Try
            Return CInt(Comando.ExecuteScalar)
        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' The query runs twice: once to test for DBNull and once to read the value. Both a NULL result
    ''' and no row end as 0, because IsDBNull(Nothing) is False and CInt(Nothing) is 0.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdAnexoTarefa As Integer) As Integer Implements IAnexoTarefaDAL._obterNoCheckSum

        Dim SQL As String = AnexoTarefaDALSQL._obterNoCheckSumSQLSelect(IdAnexoTarefa)
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        If IdAnexoTarefa <> 0 Then
            With Comando
                .Parameters.Add("@IdAnexoTarefa", SqlDbType.Int)
                .Parameters("@IdAnexoTarefa").Value = IdAnexoTarefa
            End With
        End If

        Try
            If IsDBNull(Comando.ExecuteScalar) Then
                Return 0
            Else
                Return CInt(Comando.ExecuteScalar)
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#Region " Comandos "

    ''' <summary>
    ''' The insert and update builders declare the same five parameters, with types and sizes
    ''' matching the values _incluir and _alterar assign. The fourth argument is the source column
    ''' name used when a data adapter maps rows, and values set directly ignore it.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim SQL As String = AnexoTarefaDALSQL._consultarSQLInsert()
        Dim Comando As New SqlCommand(SQL, conexao)

        ' A size of -1 declares varchar(max), so ByArquivo is not truncated, while NmArquivo is
        ' capped at 200 characters.
        Comando.Parameters.Add("@ByArquivo", SqlDbType.VarChar, -1, "ByArquivo")
        Comando.Parameters.Add("@HrAnexoTarefa", SqlDbType.DateTime, 10, "HrAnexoTarefa")
        Comando.Parameters.Add("@IdAnexoTarefa", SqlDbType.Int, 10, "IdAnexoTarefa")
        Comando.Parameters.Add("@IdTarefa", SqlDbType.Int, 10, "IdTarefa")
        Comando.Parameters.Add("@NmArquivo", SqlDbType.VarChar, 200, "NmArquivo")
        Return Comando

    End Function

    ''' <summary>
    ''' This must be kept in step with _consultarComandoIncluir, since _alterar binds the same
    ''' parameter names in the same way.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim SQL As String = AnexoTarefaDALSQL._consultarSQLUpdate()
        Dim Comando As New SqlCommand(SQL, conexao)

        Comando.Parameters.Add("@ByArquivo", SqlDbType.VarChar, -1, "ByArquivo")
        Comando.Parameters.Add("@HrAnexoTarefa", SqlDbType.DateTime, 10, "HrAnexoTarefa")
        Comando.Parameters.Add("@IdAnexoTarefa", SqlDbType.Int, 10, "IdAnexoTarefa")
        Comando.Parameters.Add("@IdTarefa", SqlDbType.Int, 10, "IdTarefa")
        Comando.Parameters.Add("@NmArquivo", SqlDbType.VarChar, 200, "NmArquivo")
        Return Comando

    End Function

    ''' <summary>
    ''' IdAnexoTarefa is accepted but not read here. The caller binds it after the command is
    ''' returned.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef IdAnexoTarefa As Integer) As System.Data.Common.DbCommand

        Dim SQL As String = AnexoTarefaDALSQL._consultarSQLDelete()
        Dim Comando As New SqlCommand(SQL, conexao)

        Comando.Parameters.Add("@IdAnexoTarefa", SqlDbType.Int, 10, "IdAnexoTarefa")
        Return Comando

    End Function

#End Region

End Class
