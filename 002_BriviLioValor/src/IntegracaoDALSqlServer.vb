' Implements the integration data-access contract for SQL Server. Each method takes SQL text from
' IntegracaoDALSQL, wraps it in a SqlCommand on the caller's BancoDeDados connection, binds
' parameters and executes it. Inserts and updates get their commands from two private builders
' that declare five parameters by name. _incluir and _alterar then fill those parameters from an
' IntegracaoBO, turning unset fields into DBNull. Every execution wraps a SqlException in
' ExecuteSqlException and rethrows any other error. The connection is never opened or closed here,
' so the caller must supply an open one and manage its lifetime.
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

Public Class IntegracaoDALSqlServer
    Implements IIntegracaoDAL

    ''' <summary>
    ''' Builds the insert command. The parameter names must match those that _incluir looks up by
    ''' name. The fourth argument only records a source column name, since values are assigned
    ''' directly rather than through a data adapter.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim SQLInsert As String = IntegracaoDALSQL._consultarSQLInsert

        Dim comando As SqlCommand = New SqlCommand(SQLInsert, conexao)
        comando.Parameters.Add("@Ds_Chave", SqlDbType.VarChar, 50, "Ds_Chave")
        ' SqlClient truncates input strings to the declared size, so a DsEvento of "ABC" would be
        ' sent as "AB"; the same applies to the 50 and 100 limits.
        comando.Parameters.Add("@Ds_Evento", SqlDbType.VarChar, 2, "Ds_Evento")
        comando.Parameters.Add("@Hr_Sincronizacao", SqlDbType.DateTime, 10, "Hr_Sincronizacao")
        comando.Parameters.Add("@Id_Integracao", SqlDbType.Int, 10, "Id_Integracao")
        comando.Parameters.Add("@Nm_Tabela", SqlDbType.VarChar, 100, "Nm_Tabela")

        Return comando
    End Function

    ''' <summary>
    ''' Declares the same five parameters as the insert builder, so _alterar can fill them with the
    ''' same code as _incluir; how they are used is decided by the update SQL.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim SQLUpdate As String = IntegracaoDALSQL._consultarSQLUpdate

        Dim comando As SqlCommand = New SqlCommand(SQLUpdate, conexao)
        comando.Parameters.Add("@Ds_Chave", SqlDbType.VarChar, 50, "Ds_Chave")
        comando.Parameters.Add("@Ds_Evento", SqlDbType.VarChar, 2, "Ds_Evento")
        comando.Parameters.Add("@Hr_Sincronizacao", SqlDbType.DateTime, 10, "Hr_Sincronizacao")
        comando.Parameters.Add("@Id_Integracao", SqlDbType.Int, 10, "Id_Integracao")
        comando.Parameters.Add("@Nm_Tabela", SqlDbType.VarChar, 100, "Nm_Tabela")

        Return comando
    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef IdIntegracao As Integer) As DbCommand
        Dim SQLDelete As String = IntegracaoDALSQL._consultarSQLDelete

        Dim comando As SqlCommand = New SqlCommand(SQLDelete, conexao)
        comando.Parameters.Add("@Id_Integracao", SqlDbType.Int, 10, "Id_Integracao")

        Return comando
    End Function

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal IdIntegracao As Integer = 0) As DbDataReader Implements IIntegracaoDAL._consultar
        Dim SQLSelect As String = IntegracaoDALSQL._consultarSQLSelect(IdIntegracao)

        Dim comando As SqlCommand = New SqlCommand(SQLSelect, BDados.Conexao)

        If (IdIntegracao <> 0) Then
            With comando
                .Parameters.Add("@IdIntegracao", SqlDbType.Int)
                .Parameters("@IdIntegracao").Value = IdIntegracao
            End With
        End If
        Try
            Return comando.ExecuteReader

        Catch ex As SqlException
            ' The original SqlException stays as the inner exception, while the message comes from
            ' ParaString.MergeSqlEParametro applied to the command and the error.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same flow as _consultar, but with the SQL from _obterSQLSelect; with an id of 0 no parameter
    ''' is bound.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef IdIntegracao As Integer) As DbDataReader Implements IIntegracaoDAL._obter
        Dim SQLSelect As String = IntegracaoDALSQL._obterSQLSelect(IdIntegracao)

        Dim comando As SqlCommand = New SqlCommand(SQLSelect, BDados.Conexao)
        If (IdIntegracao <> 0) Then
            With comando
                .Parameters.Add("@IdIntegracao", SqlDbType.Int)
                .Parameters("@IdIntegracao").Value = IdIntegracao
            End With
        End If
        Try
            Return comando.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef IntegracaoBO As IntegracaoBO) Implements IIntegracaoDAL._incluir
        Dim comando As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        ' Unset fields become DBNull: a Nothing string, the default DateTime and an id of 0 are
        ' all sent as NULL. For example, a BO with only DsChave and NmTabela set inserts NULL for
        ' the event, the time and the id.
        With IntegracaoBO
            If (Not .DsChave Is Nothing) Then
                comando.Parameters("@Ds_Chave").Value = .DsChave
            Else
                comando.Parameters("@Ds_Chave").Value = Convert.DBNull
            End If
            If (Not .DsEvento Is Nothing) Then
                comando.Parameters("@Ds_Evento").Value = .DsEvento
            Else
                comando.Parameters("@Ds_Evento").Value = Convert.DBNull
            End If
            ' New DateTime is the default value (January 1 of year 1), so comparing against it
            ' detects a timestamp that was never assigned.
            If (.HrSincronizacao <> New DateTime) Then
                comando.Parameters("@Hr_Sincronizacao").Value = .HrSincronizacao
            Else
                comando.Parameters("@Hr_Sincronizacao").Value = Convert.DBNull
            End If
            If (.IdIntegracao <> 0) Then
                comando.Parameters("@Id_Integracao").Value = .IdIntegracao
            Else
                comando.Parameters("@Id_Integracao").Value = Convert.DBNull
            End If
            If (Not .NmTabela Is Nothing) Then
                comando.Parameters("@Nm_Tabela").Value = .NmTabela
            Else
                comando.Parameters("@Nm_Tabela").Value = Convert.DBNull
            End If
        End With
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Binds fields with the same NULL rules as _incluir, so an id of 0 is sent as NULL and the
    ''' update SQL then decides which rows match.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef IntegracaoBO As IntegracaoBO) Implements IIntegracaoDAL._alterar
        Dim comando As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With IntegracaoBO
            If (Not .DsChave Is Nothing) Then
                comando.Parameters("@Ds_Chave").Value = .DsChave
            Else
                comando.Parameters("@Ds_Chave").Value = Convert.DBNull
            End If
            If (Not .DsEvento Is Nothing) Then
                comando.Parameters("@Ds_Evento").Value = .DsEvento
            Else
                comando.Parameters("@Ds_Evento").Value = Convert.DBNull
            End If
            If (.HrSincronizacao <> New DateTime) Then
                comando.Parameters("@Hr_Sincronizacao").Value = .HrSincronizacao
            Else
                comando.Parameters("@Hr_Sincronizacao").Value = Convert.DBNull
            End If
            If (.IdIntegracao <> 0) Then
                comando.Parameters("@Id_Integracao").Value = .IdIntegracao
            Else
                comando.Parameters("@Id_Integracao").Value = Convert.DBNull
            End If
            If (Not .NmTabela Is Nothing) Then
                comando.Parameters("@Nm_Tabela").Value = .NmTabela
            Else
                comando.Parameters("@Nm_Tabela").Value = Convert.DBNull
            End If
        End With
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef IdIntegracao As Integer) Implements IIntegracaoDAL._excluir
        Dim comando As DbCommand = _consultarComandoExcluir(BDados.Conexao, IdIntegracao)

        ' Unlike the insert and update paths, the id is bound exactly as given, so 0 is sent as 0,
        ' not NULL.
        comando.Parameters("@Id_Integracao").Value = IdIntegracao

        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Function _existe(ByRef BDados As BancoDeDados, ByRef IdIntegracao As Integer) As Boolean Implements IIntegracaoDAL._existe
        Dim SQLSelect As String = IntegracaoDALSQL._existeSQLSelect(IdIntegracao)

        Dim comando As SqlCommand = New SqlCommand(SQLSelect, BDados.Conexao)
        Dim valSqlRetorno As Object

        ' As in the reader methods, @IdIntegracao is bound only for a nonzero id.
        If (IdIntegracao <> 0) Then
            With comando
                .Parameters.Add("@IdIntegracao", SqlDbType.Int)
                .Parameters("@IdIntegracao").Value = IdIntegracao
            End With
        End If
        Try
            valSqlRetorno = comando.ExecuteScalar
            ' ExecuteScalar gives Nothing only when the query returns no row. A NULL or
            ' empty value still means the row exists.
            If (valSqlRetorno IsNot Nothing) Then
                Return True
            End If

            Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs a query with no parameters and converts the scalar Object to Integer on return, so the
    ''' SQL must yield a number; what identifier it produces is defined in IntegracaoDALSQL.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IIntegracaoDAL._consultarIdentificador
        Dim SQLSelect As String = IntegracaoDALSQL._consultarSQLSelectIdentificador()

        Dim comando As SqlCommand = New SqlCommand(SQLSelect, BDados.Conexao)

        Try
            Return comando.ExecuteScalar

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdIntegracao As Integer) As Integer Implements IIntegracaoDAL._obterNoCheckSum
        Dim SQLSelect As String = IntegracaoDALSQL._obterNoCheckSumSQLSelect(IdIntegracao)

        Dim comando As SqlCommand = New SqlCommand(SQLSelect, BDados.Conexao)
        If (IdIntegracao <> 0) Then
            With comando
                .Parameters.Add("@IdIntegracao", SqlDbType.Int)
                .Parameters("@IdIntegracao").Value = IdIntegracao
            End With
        End If
        Try
            ' A database NULL from the query maps to 0. Otherwise the query runs a second time,
            ' and that result is converted to Integer on return.
            If (IsDBNull(comando.ExecuteScalar)) Then
                Return 0
            Else
                Return comando.ExecuteScalar
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
End Class
