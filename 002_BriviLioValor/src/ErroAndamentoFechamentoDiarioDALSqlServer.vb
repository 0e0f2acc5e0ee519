' Data access on SQL Server for error records kept under three integer keys (CdPessoaUsuaria,
' NoErro, NoSequencia) plus a text field, DsErro. Read methods take their SQL text from
' ERROANDAMENTOFECHAMENTODIARIODALSQL, build a SqlCommand on BDados.Conexao and bind only the keys
' that are non-zero. Write methods get prepared commands from the private factories at the end and
' fill them from the business object or the keys. Commands run on the caller's connection, which
' must already be open, because nothing here opens or closes it. Every SqlException is rethrown as
' ExecuteSqlException, carrying text built from the command and the error.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

Public Class ErroAndamentoFechamentoDiarioDALSqlServer
    Implements IErroAndamentoFechamentoDiarioDAL


#Region " DbDataReader "

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoErro As Integer = 0, Optional ByVal NoSequencia As Integer = 0) As Common.DbDataReader Implements IErroAndamentoFechamentoDiarioDAL._consultar
        Dim sql As String = ERROANDAMENTOFECHAMENTODIARIODALSQL._consultarSQLSelect(CdPessoaUsuaria, NoErro, NoSequencia)

        Dim sqlComando As New SqlCommand(sql, BDados.Conexao) 'Conexao dentro do BDados

        If CdPessoaUsuaria <> 0 Then
            With sqlComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoErro <> 0 Then
            With sqlComando
                .Parameters.Add("@NoErro", SqlDbType.Int)
                .Parameters("@NoErro").Value = NoErro
            End With
        End If
        If NoSequencia <> 0 Then
            With sqlComando
                .Parameters.Add("@NoSequencia", SqlDbType.Int)
                .Parameters("@NoSequencia").Value = NoSequencia
            End With
        End If

        Try
            Dim dr As SqlDataReader
            dr = sqlComando.ExecuteReader()
            ' Assigning to the function name sets the return value, and the open reader is handed
            ' to the caller.
            _consultar = dr
        Catch ex As SqlException
            ' Tratamento
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComando, ex), ex)
        Catch ex As Exception
            ' Tratamento
            Throw ex
        End Try

    End Function

#End Region


    ''' <summary>
    ''' Follows the same binding rule as _consultar, with the SQL taken from _obterSQLSelect. The
    ''' ByRef keys are only read, never changed.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoErro As Integer, ByRef NoSequencia As Integer) As Common.DbDataReader Implements IErroAndamentoFechamentoDiarioDAL._obter
        Dim sql As String = ERROANDAMENTOFECHAMENTODIARIODALSQL._obterSQLSelect(CdPessoaUsuaria, NoErro, NoSequencia)

        Dim sqlComando As New SqlCommand(sql, BDados.Conexao) 'Conexao dentro do BDados


        If CdPessoaUsuaria <> 0 Then
            With sqlComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoErro <> 0 Then
            With sqlComando
                .Parameters.Add("@NoErro", SqlDbType.Int)
                .Parameters("@NoErro").Value = NoErro
            End With
        End If
        If NoSequencia <> 0 Then
            With sqlComando
                .Parameters.Add("@NoSequencia", SqlDbType.Int)
                .Parameters("@NoSequencia").Value = NoSequencia
            End With
        End If

        ' A failure while opening the reader keeps the SQL and parameter details in the wrapped
        ' exception, so the failing statement can be reproduced.
        Try
            Dim dr As SqlDataReader
            dr = sqlComando.ExecuteReader()
            _obter = dr
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Inserts one record with the command from _consultarComandoIncluir, which has all four
    ''' parameters declared but no values. This method must set every value before executing.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ErroAndamentoFechamentoDiarioBO As ErroAndamentoFechamentoDiarioBO) Implements IErroAndamentoFechamentoDiarioDAL._incluir
        Dim sqlComando As Common.DbCommand

        sqlComando = _
            _consultarComandoIncluir(BDados.Conexao)


        With ErroAndamentoFechamentoDiarioBO

            ' An integer of zero is stored as a database NULL rather than 0. Example:
            ' CdPessoaUsuaria = 0 writes NULL into Cd_PessoaUsuaria.
            If .CdPessoaUsuaria <> 0 Then
                sqlComando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                sqlComando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' Unlike the integers, a missing description becomes an empty string, so Ds_Erro never
            ' receives NULL from this method.
            If Not .DsErro Is Nothing Then
                sqlComando.Parameters("@Ds_Erro").Value = .DsErro
            Else
                sqlComando.Parameters("@Ds_Erro").Value = String.Empty
            End If
            If Not .NoErro = 0 Then
                sqlComando.Parameters("@No_Erro").Value = .NoErro
            Else
                sqlComando.Parameters("@No_Erro").Value = Convert.DBNull
            End If
            If Not .NoSequencia = 0 Then
                sqlComando.Parameters("@No_Sequencia").Value = .NoSequencia
            Else
                sqlComando.Parameters("@No_Sequencia").Value = Convert.DBNull
            End If

        End With


        Try
            ' The affected-row count is discarded, so an insert that changes no rows is not
            ' reported.
            sqlComando.ExecuteNonQuery()
        Catch ex As SqlException
            ' Tratamento
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComando, ex), ex)
        Catch ex As Exception
            ' Tratamento
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Uses the same zero-to-NULL and Nothing-to-empty mapping as _incluir, applied to the update
    ''' command. Which row changes depends entirely on how the SQL text uses the bound values.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ErroAndamentoFechamentoDiarioBO As ErroAndamentoFechamentoDiarioBO) Implements IErroAndamentoFechamentoDiarioDAL._alterar
        Dim sqlComando As Common.DbCommand

        sqlComando = _
            _consultarComandoAtualizar(BDados.Conexao)

        With ErroAndamentoFechamentoDiarioBO

            If .CdPessoaUsuaria <> 0 Then
                sqlComando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                sqlComando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If Not .DsErro Is Nothing Then
                sqlComando.Parameters("@Ds_Erro").Value = .DsErro
            Else
                sqlComando.Parameters("@Ds_Erro").Value = String.Empty
            End If
            If Not .NoErro = 0 Then
                sqlComando.Parameters("@No_Erro").Value = .NoErro
            Else
                sqlComando.Parameters("@No_Erro").Value = Convert.DBNull
            End If
            If Not .NoSequencia = 0 Then
                sqlComando.Parameters("@No_Sequencia").Value = .NoSequencia
            Else
                sqlComando.Parameters("@No_Sequencia").Value = Convert.DBNull
            End If

        End With


        Try
            ' The affected-row count is ignored here as well, so updating a record that does not
            ' exist raises no error.
            sqlComando.ExecuteNonQuery()
        Catch ex As SqlException
            ' Tratamento
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComando, ex), ex)
        Catch ex As Exception
            ' Tratamento
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Unlike insert and update, zero keys are bound as the value 0, not NULL. The keys passed to
    ''' the factory are not used there, so the values are set here.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoErro As Integer, ByRef NoSequencia As Integer) Implements IErroAndamentoFechamentoDiarioDAL._excluir
        Dim sqlComando As Common.DbCommand
        sqlComando = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, NoErro, NoSequencia)

        sqlComando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        sqlComando.Parameters("@No_Erro").Value = NoErro
        sqlComando.Parameters("@No_Sequencia").Value = NoSequencia

        Try
            sqlComando.ExecuteNonQuery()
        Catch ex As SqlException
            ' Tratamento
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComando, ex), ex)
        Catch ex As Exception
            ' Tratamento
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Uses the same conditional binding as _consultar, with the SQL from _existeSQLSelect. The
    ''' decision rests on the first column of the first row.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoErro As Integer, ByRef NoSequencia As Integer) As Boolean _
             Implements IErroAndamentoFechamentoDiarioDAL._existe

        Dim sql As String = ErroAndamentoFechamentoDiarioDALSQL._existeSQLSelect(CdPessoaUsuaria, NoErro, NoSequencia)

        Dim sqlComando As New SqlCommand(sql, BDados.Conexao) 'Conexao dentro do BDados

        If CdPessoaUsuaria <> 0 Then
            With sqlComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoErro <> 0 Then
            With sqlComando
                .Parameters.Add("@NoErro", SqlDbType.Int)
                .Parameters("@NoErro").Value = NoErro
            End With
        End If
        If NoSequencia <> 0 Then
            With sqlComando
                .Parameters.Add("@NoSequencia", SqlDbType.Int)
                .Parameters("@NoSequencia").Value = NoSequencia
            End With
        End If


        Try
            ' ExecuteScalar returns Nothing when there are no rows. In a VB string comparison,
            ' Nothing equals String.Empty, so no rows gives False. Example: a scalar of 1 becomes
            ' "1", which gives True.
            Dim result As String = sqlComando.ExecuteScalar
            If Not result = String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Has no parameters. The scalar is implicitly converted to Integer on return, so a result that
    ''' cannot convert raises an exception, which reaches the second Catch.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer _
             Implements IErroAndamentoFechamentoDiarioDAL._consultarIdentificador


        Dim sql As String = ERROANDAMENTOFECHAMENTODIARIODALSQL._consultarSQLSelectIdentificador

        Dim sqlComando As New SqlCommand(sql, BDados.Conexao) 'Conexao dentro do BDados

        Try
            Return sqlComando.ExecuteScalar
        Catch ex As SqlException
            ' Tratamento
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComando, ex), ex)
        Catch ex As Exception
            ' Tratamento
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Uses the same conditional binding as _consultar, with the SQL from
    ''' _obterNoCheckSumSQLSelect.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoErro As Integer, ByRef NoSequencia As Integer) As Integer Implements IErroAndamentoFechamentoDiarioDAL._obterNoCheckSum


        Dim sql As String = ERROANDAMENTOFECHAMENTODIARIODALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NoErro, NoSequencia)

        Dim sqlComando As New SqlCommand(sql, BDados.Conexao) 'Conexao dentro do BDados


        If CdPessoaUsuaria <> 0 Then
            With sqlComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoErro <> 0 Then
            With sqlComando
                .Parameters.Add("@NoErro", SqlDbType.Int)
                .Parameters("@NoErro").Value = NoErro
            End With
        End If
        If NoSequencia <> 0 Then
            With sqlComando
                .Parameters.Add("@NoSequencia", SqlDbType.Int)
                .Parameters("@NoSequencia").Value = NoSequencia
            End With
        End If

        Try
            ' A database NULL maps to 0. Otherwise the query runs a second time to fetch the
            ' value, so each non-NULL call makes two round trips, and the two results can differ
            ' if the data changes in between.
            If IsDBNull(sqlComando.ExecuteScalar) Then
                Return 0
            Else
                Return sqlComando.ExecuteScalar
            End If
        Catch ex As SqlException
            ' Tratamento
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComando, ex), ex)
        Catch ex As Exception
            ' Tratamento
            Throw ex
        End Try

    End Function

#Region " SqlCommand "

    ''' <summary>
    ''' Declares the insert parameters but leaves their values unset for _incluir to fill. The
    ''' fourth argument is the source column name, which only matters when the command is used by a
    ''' data adapter. Ds_Erro is declared as VarChar with size 1024.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim sql As String = ErroAndamentoFechamentoDiarioDALSQL._consultarSQLInsert
        Dim sqlComando As New SqlCommand(sql, conexao)

        ' The parameter names here use underscores, such as @Cd_PessoaUsuaria, unlike the read
        ' methods, so the insert SQL text must use these names.
        sqlComando.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        sqlComando.Parameters.Add("@Ds_Erro", System.Data.SqlDbType.VarChar, 1024, "Ds_Erro")
        sqlComando.Parameters.Add("@No_Erro", System.Data.SqlDbType.Int, 10, "No_Erro")
        sqlComando.Parameters.Add("@No_Sequencia", System.Data.SqlDbType.Int, 10, "No_Sequencia")

        Return sqlComando

    End Function


    ''' <summary>
    ''' Declares the same four parameters as the insert factory, for the update SQL text. _alterar
    ''' depends on these exact names when it assigns values.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim sql As String = ErroAndamentoFechamentoDiarioDALSQL._consultarSQLUpdate
        Dim sqlComando As New SqlCommand(sql, conexao)

        sqlComando.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        sqlComando.Parameters.Add("@Ds_Erro", System.Data.SqlDbType.VarChar, 1024, "Ds_Erro")
        sqlComando.Parameters.Add("@No_Erro", System.Data.SqlDbType.Int, 10, "No_Erro")
        sqlComando.Parameters.Add("@No_Sequencia", System.Data.SqlDbType.Int, 10, "No_Sequencia")

        Return sqlComando

    End Function


    ''' <summary>
    ''' The three key arguments are accepted but not read, and only the parameters are declared.
    ''' Ds_Erro is absent because deletion binds keys only.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef NoErro As Integer, ByRef NoSequencia As Integer) As Common.DbCommand

        Dim sql As String = ErroAndamentoFechamentoDiarioDALSQL._consultarSQLDelete
        Dim sqlComando As New SqlCommand(sql, conexao)

        sqlComando.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        sqlComando.Parameters.Add("@No_Erro", System.Data.SqlDbType.Int, 10, "No_Erro")
        sqlComando.Parameters.Add("@No_Sequencia", System.Data.SqlDbType.Int, 10, "No_Sequencia")

        Return sqlComando

    End Function

#End Region

End Class
