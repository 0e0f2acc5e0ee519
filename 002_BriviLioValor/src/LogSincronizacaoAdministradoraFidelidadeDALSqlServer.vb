' Runs the create, read, update, delete and lookup operations for synchronization log records
' against SQL Server. Each method takes SQL text from
' LogSincronizacaoAdministradoraFidelidadeDALSQL, builds a SqlCommand on the connection held by
' the BancoDeDados argument, binds parameters and executes it. Reads return an open DbDataReader
' or a scalar, and writes use ExecuteNonQuery. Insert and update get their commands from private
' factories at the end, which declare the parameters that _incluir and _alterar then fill. Every
' SqlException is rethrown as ExecuteSqlException, whose message merges the command with the
' error.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Public Class LogSincronizacaoAdministradoraFidelidadeDALSqlServer
    Implements ILogSincronizacaoAdministradoraFidelidadeDAL


#Region "Consultar"
    ''' <summary>
    ''' Returns the reader still open on BDados.Conexao, so the caller must close it before that
    ''' connection can run another command. The id defaults to 0, which leaves the command with no
    ''' parameter.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal IdSincronizacaoAdministradoraFidelidade As Int32 = 0) As _
        System.Data.Common.DbDataReader Implements ILogSincronizacaoAdministradoraFidelidadeDAL._consultar
        Dim SQL As String = LogSincronizacaoAdministradoraFidelidadeDALSQL._consultarSQLSelect(IdSincronizacaoAdministradoraFidelidade)
        Dim Comando As SqlClient.SqlCommand = _
            New SqlClient.SqlCommand(SQL, BDados.Conexao)
        ' The parameter is added only for a nonzero id, so the SQL built for 0 must not reference
        ' it, or execution raises a SqlException. This name has no underscore, unlike the
        ' "@Id_..." name used by the write commands, and each SQL text must use its own spelling.
        If IdSincronizacaoAdministradoraFidelidade <> 0 Then
            With Comando
                .Parameters.Add("@IdSincronizacaoAdministradoraFidelidade", SqlDbType.Int)
                .Parameters("@IdSincronizacaoAdministradoraFidelidade").Value = IdSincronizacaoAdministradoraFidelidade
            End With
        End If
        Try
            Return Comando.ExecuteReader
        Catch e As System.Data.SqlClient.SqlException
            ' The SqlException stays as the inner exception, and the message adds the command text
            ' and parameters to help trace which statement failed.
            Throw New ExecuteSqlException( _
                Conversor.ParaString.MergeSqlEParametro(Comando, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Obter"
    ''' <summary>
    ''' Follows the same pattern as _consultar, with SQL from _obterSQLSelect. The ByRef id is only
    ''' read, never changed.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef IdSincronizacaoAdministradoraFidelidade As Int32) As _
        System.Data.Common.DbDataReader Implements ILogSincronizacaoAdministradoraFidelidadeDAL._obter
        Dim SQL As String = LogSincronizacaoAdministradoraFidelidadeDALSQL._obterSQLSelect(IdSincronizacaoAdministradoraFidelidade)
        Dim Comando As SqlClient.SqlCommand = _
            New SqlClient.SqlCommand(SQL, BDados.Conexao)
        If IdSincronizacaoAdministradoraFidelidade <> 0 Then
            With Comando
                .Parameters.Add("@IdSincronizacaoAdministradoraFidelidade", SqlDbType.Int)
                .Parameters("@IdSincronizacaoAdministradoraFidelidade").Value = IdSincronizacaoAdministradoraFidelidade
            End With
        End If
        Try
            Return Comando.ExecuteReader
        Catch e As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException( _
                Conversor.ParaString.MergeSqlEParametro(Comando, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Incluir"
    ''' <summary>
    ''' Fills the four parameters declared by _consultarComandoIncluir from the business object and
    ''' runs the insert.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef LogSincronizacaoAdministradoraFidelidadeBO As LogSincronizacaoAdministradoraFidelidadeBO) Implements ILogSincronizacaoAdministradoraFidelidadeDAL._incluir
        Dim Comando As DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With LogSincronizacaoAdministradoraFidelidadeBO
            ' A Nothing string is stored as an empty string, not as NULL. For example, DsChave =
            ' Nothing and NmTabela = "X" send "" and "X".
            If Not .DsChave Is Nothing Then
                Comando.Parameters("@Ds_Chave").Value = .DsChave
            Else
                Comando.Parameters("@Ds_Chave").Value = String.Empty
            End If
            ' "= Nothing" compares with the default value of the property's type, so an unset time
            ' is sent as DBNull rather than as that default.
            If Not .HrSincronizacao = Nothing Then
                Comando.Parameters("@Hr_Sincronizacao").Value = .HrSincronizacao
            Else
                Comando.Parameters("@Hr_Sincronizacao").Value = System.Convert.DBNull
            End If
            ' An id of 0 is sent as DBNull. Zero therefore counts as "no id" here, as it does in
            ' the read methods.
            If Not .IdSincronizacaoAdministradoraFidelidade = 0 Then
                Comando.Parameters("@Id_SincronizacaoAdministradoraFidelidade").Value = .IdSincronizacaoAdministradoraFidelidade
            Else
                Comando.Parameters("@Id_SincronizacaoAdministradoraFidelidade").Value = System.Convert.DBNull
            End If
            If Not .NmTabela Is Nothing Then
                Comando.Parameters("@Nm_Tabela").Value = .NmTabela
            Else
                Comando.Parameters("@Nm_Tabela").Value = String.Empty
            End If
        End With
        Try
            Comando.ExecuteNonQuery()
        Catch e As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException( _
                Conversor.ParaString.MergeSqlEParametro(Comando, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "Alterar"
    ''' <summary>
    ''' Uses the same value mapping as _incluir (empty strings for Nothing, DBNull for a default
    ''' time or a 0 id), but with the update command. Any change to one mapping should be made to
    ''' both.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef LogSincronizacaoAdministradoraFidelidadeBO As LogSincronizacaoAdministradoraFidelidadeBO) Implements ILogSincronizacaoAdministradoraFidelidadeDAL._alterar
        Dim Comando As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With LogSincronizacaoAdministradoraFidelidadeBO
            If Not .DsChave Is Nothing Then
                Comando.Parameters("@Ds_Chave").Value = .DsChave
            Else
                Comando.Parameters("@Ds_Chave").Value = String.Empty
            End If
            If Not .HrSincronizacao = Nothing Then
                Comando.Parameters("@Hr_Sincronizacao").Value = .HrSincronizacao
            Else
                Comando.Parameters("@Hr_Sincronizacao").Value = System.Convert.DBNull
            End If
            If Not .IdSincronizacaoAdministradoraFidelidade = 0 Then
                Comando.Parameters("@Id_SincronizacaoAdministradoraFidelidade").Value = .IdSincronizacaoAdministradoraFidelidade
            Else
                Comando.Parameters("@Id_SincronizacaoAdministradoraFidelidade").Value = System.Convert.DBNull
            End If
            If Not .NmTabela Is Nothing Then
                Comando.Parameters("@Nm_Tabela").Value = .NmTabela
            Else
                Comando.Parameters("@Nm_Tabela").Value = String.Empty
            End If
        End With
        Try
            Comando.ExecuteNonQuery()
        Catch e As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException( _
                Conversor.ParaString.MergeSqlEParametro(Comando, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "Excluir"
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef IdSincronizacaoAdministradoraFidelidade As Int32) Implements ILogSincronizacaoAdministradoraFidelidadeDAL._excluir
        ' The factory only declares the parameter. Its value is bound on the next line.
        Dim Comando As DbCommand = _consultarComandoExcluir(BDados.Conexao, IdSincronizacaoAdministradoraFidelidade)
        With Comando
            ' Bound unconditionally, so an id of 0 is sent as 0, unlike the DBNull that _incluir
            ' and _alterar send.
            .Parameters("@Id_SincronizacaoAdministradoraFidelidade").Value = IdSincronizacaoAdministradoraFidelidade
        End With
        Try
            Comando.ExecuteNonQuery()
        Catch e As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException( _
                Conversor.ParaString.MergeSqlEParametro(Comando, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "Existe"
    ''' <summary>
    ''' Reports whether the lookup query returns a non-empty first value. The id parameter is bound
    ''' only when nonzero, as in _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, _
                             ByRef IdSincronizacaoAdministradoraFidelidade As Int32) As Boolean Implements ILogSincronizacaoAdministradoraFidelidadeDAL._existe
        Dim SQL As String = LogSincronizacaoAdministradoraFidelidadeDALSQL._existeSQLSelect(IdSincronizacaoAdministradoraFidelidade)
        Dim Comando As SqlClient.SqlCommand = _
            New SqlClient.SqlCommand(SQL, BDados.Conexao)
        If IdSincronizacaoAdministradoraFidelidade <> 0 Then
            With Comando
                .Parameters.Add("@IdSincronizacaoAdministradoraFidelidade", SqlDbType.Int)
                .Parameters("@IdSincronizacaoAdministradoraFidelidade").Value = IdSincronizacaoAdministradoraFidelidade
            End With
        End If
        Try
            ' The scalar is converted to String by implicit conversion. A scalar of 7 becomes "7",
            ' which gives True.
            Dim Retorno As String = Comando.ExecuteScalar
            ' When no row comes back, ExecuteScalar returns Nothing. In VB, Nothing compares equal
            ' to String.Empty, so the result is False.
            If Not Retorno = String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch e As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException( _
                Conversor.ParaString.MergeSqlEParametro(Comando, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region
#Region "ConsultarIdentificador"
    ''' <summary>
    ''' Runs a parameterless scalar query and converts its first value with CInt. A Nothing result,
    ''' meaning no row, becomes 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ILogSincronizacaoAdministradoraFidelidadeDAL._consultarIdentificador
        Dim SQL As String = LogSincronizacaoAdministradoraFidelidadeDALSQL._consultarSQLSelectIdentificador()
        Dim Comando As SqlClient.SqlCommand = _
            New SqlClient.SqlCommand(SQL, BDados.Conexao)
        Try
            Return CInt(Comando.ExecuteScalar)
        Catch e As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException( _
                Conversor.ParaString.MergeSqlEParametro(Comando, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region
#Region "ObterNoChecksum"
    ''' <summary>
    ''' Returns the integer from _obterNoCheckSumSQLSelect, with 0 standing for a NULL result.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdSincronizacaoAdministradoraFidelidade As Int32) As Integer _
        Implements ILogSincronizacaoAdministradoraFidelidadeDAL._obterNoCheckSum
        Dim Sql As String = LogSincronizacaoAdministradoraFidelidadeDALSQL._obterNoCheckSumSQLSelect(IdSincronizacaoAdministradoraFidelidade)
        Dim Comando As New SqlClient.SqlCommand(Sql, BDados.Conexao)
        Dim CheckSum As Integer
        ' As in the other reads, a 0 id binds no parameter.
        If IdSincronizacaoAdministradoraFidelidade <> 0 Then
            With Comando
                .Parameters.Add("@IdSincronizacaoAdministradoraFidelidade", SqlDbType.Int)
                .Parameters("@IdSincronizacaoAdministradoraFidelidade").Value = IdSincronizacaoAdministradoraFidelidade
            End With
        End If
        Try
            ' The query runs once here for the NULL test and again on the next branch to read the
            ' value, so each call makes two round trips. The two results can differ if the data
            ' changes between them.
            If IsDBNull(Comando.ExecuteScalar) Then
                CheckSum = 0
            Else
                ' Implicit conversion to Integer. A Nothing result, meaning no row, also ends as
                ' 0.
                CheckSum = Comando.ExecuteScalar
            End If
            Return CheckSum
        Catch e As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException( _
                Conversor.ParaString.MergeSqlEParametro(Comando, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region
#Region "DbCommand de Manutencao"
    ''' <summary>
    ''' Declares the insert parameters with SQL types and lengths (Ds_Chave 50, Nm_Tabela 100) and
    ''' source column names. The id is declared BigInt even though callers supply Int32 values.
    ''' Values are left unset for _incluir to assign.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String = LogSincronizacaoAdministradoraFidelidadeDALSQL._consultarSQLInsert()
        Dim Comando As New SqlClient.SqlCommand(SQL, conexao)
        Comando.Parameters.Add("@Ds_Chave", SqlDbType.VarChar, 50, "Ds_Chave")
        Comando.Parameters.Add("@Hr_Sincronizacao", SqlDbType.DateTime, 10, "Hr_Sincronizacao")
        Comando.Parameters.Add("@Id_SincronizacaoAdministradoraFidelidade", SqlDbType.BigInt, 15, "Id_SincronizacaoAdministradoraFidelidade")
        Comando.Parameters.Add("@Nm_Tabela", SqlDbType.VarChar, 100, "Nm_Tabela")
        Return Comando
    End Function
    ''' <summary>
    ''' Declares the same four parameters as _consultarComandoIncluir for the update SQL. The two
    ''' lists must stay identical, because _alterar assigns them by name.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String = LogSincronizacaoAdministradoraFidelidadeDALSQL._consultarSQLUpdate()
        Dim Comando As New SqlClient.SqlCommand(SQL, conexao)
        Comando.Parameters.Add("@Ds_Chave", SqlDbType.VarChar, 50, "Ds_Chave")
        Comando.Parameters.Add("@Hr_Sincronizacao", SqlDbType.DateTime, 10, "Hr_Sincronizacao")
        Comando.Parameters.Add("@Id_SincronizacaoAdministradoraFidelidade", SqlDbType.BigInt, 15, "Id_SincronizacaoAdministradoraFidelidade")
        Comando.Parameters.Add("@Nm_Tabela", SqlDbType.VarChar, 100, "Nm_Tabela")
        Return Comando
    End Function
    ''' <summary>
    ''' Declares only the id parameter for the delete SQL. _excluir sets its value after this
    ''' returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef IdSincronizacaoAdministradoraFidelidade As Int32) As DbCommand
        Dim SQL As String = LogSincronizacaoAdministradoraFidelidadeDALSQL._consultarSQLDelete()
        Dim Comando As New SqlClient.SqlCommand(SQL, conexao)
        Comando.Parameters.Add("@Id_SincronizacaoAdministradoraFidelidade", SqlDbType.BigInt, 15, "Id_SincronizacaoAdministradoraFidelidade")
        Return Comando
    End Function

#End Region
End Class
