' Implements IAlmoxarifadoDAL for SQL Server. Each operation gets its SQL text from
' AlmoxarifadoDALSQL, runs it as a SqlCommand on the connection held by BancoDeDados, and binds
' keys and values as parameters. Reads bind only codes that are not zero and names that are not
' blank. Inserts and updates fill the four columns of an AlmoxarifadoBO through commands from the
' private builder functions, turning unset values into DBNull. Every SqlException is wrapped in
' ExecuteSqlException, the class keeps no state of its own, and readers it returns stay open on
' the caller's connection until the caller closes them.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

Public Class AlmoxarifadoDALSqlServer : Implements IAlmoxarifadoDAL

#Region "Métodos Privados"


#Region "Instancias Locais"

#End Region

#Region "Funções Obrigatórias"

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdAlmoxarifado As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal NmAlmoxarifado As String = "") _
        As DbDataReader Implements IAlmoxarifadoDAL._consultar
        Dim sql As String = AlmoxarifadoDALSQL._consultarSQLSelect(CdAlmoxarifado, CdPessoaUsuaria, NmAlmoxarifado)
        Dim cmd As SqlCommand = New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

        ' Comparing an Integer with Nothing in VB tests against 0, so 0 is treated as "no filter"
        ' and can never be searched for.
        If CdAlmoxarifado <> Nothing Then
            With cmd
                .Parameters.Add("@CdAlmoxarifado", SqlDbType.Int)
                .Parameters("@CdAlmoxarifado").Value = CdAlmoxarifado
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' Trim is used only for the test: a name made only of spaces counts as blank, but a real
        ' name is bound untrimmed.
        If NmAlmoxarifado.Trim <> "" Then
            With cmd
                .Parameters.Add("@NmAlmoxarifado", SqlDbType.VarChar)
                .Parameters("@NmAlmoxarifado").Value = NmAlmoxarifado
            End With
        End If

        Try
            ' The reader is returned open and tied to BDados.Conexao. The caller must read and
            ' close it before running another command on that connection.
            Return cmd.ExecuteReader
        Catch e As SqlException
            ' MergeSqlEParametro builds the new exception's message from the command and the SQL
            ' error, and the original exception is kept as the inner exception.
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, e), e)
        Catch e As Exception
            Throw e
        End Try
    End Function

    ''' <summary>
    ''' Fetches a single record by its two codes and binds them with the same zero-means-absent rule
    ''' as _consultar. The ByRef arguments are only read, never assigned.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdAlmoxarifado As Integer, ByRef CdPessoaUsuaria As Integer) _
        As DbDataReader Implements IAlmoxarifadoDAL._obter
        Dim sql As String = AlmoxarifadoDALSQL._obterSQLSelect(CdAlmoxarifado, CdPessoaUsuaria)
        Dim cmd As SqlCommand = New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

        If CdAlmoxarifado <> Nothing Then
            With cmd
                .Parameters.Add("@CdAlmoxarifado", SqlDbType.Int)
                .Parameters("@CdAlmoxarifado").Value = CdAlmoxarifado
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            Return cmd.ExecuteReader
        Catch e As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, e), e)
        Catch e As Exception
            Throw e
        End Try
    End Function

    ''' <summary>
    ''' Fills the prepared insert command from the business object and runs it. The four parameter
    ''' names set here must match those declared in _consultarComandoIncluir, or the indexer fails.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef AlmoxarifadoBO As AlmoxarifadoBO) Implements IAlmoxarifadoDAL._incluir
        Dim cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With AlmoxarifadoBO

            ' A zero code is sent as NULL rather than 0, so the database decides what an unset key
            ' means.
            If (.CdAlmoxarifado <> Nothing) Then
                cmd.Parameters("@Cd_Almoxarifado").Value = .CdAlmoxarifado
            Else
                cmd.Parameters("@Cd_Almoxarifado").Value = DBNull.Value
            End If

            If (.CdPessoaUsuaria <> Nothing) Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If

            ' IcSincronizado is sent as NULL only when it actually holds DBNull; any other value
            ' is passed through unchanged.
            If (Not IsDBNull(.IcSincronizado)) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If

            ' A Nothing name becomes NULL, while an empty string is sent as an empty string.
            If (.NmAlmoxarifado IsNot Nothing) Then
                cmd.Parameters("@Nm_Almoxarifado").Value = .NmAlmoxarifado
            Else
                cmd.Parameters("@Nm_Almoxarifado").Value = DBNull.Value
            End If

        End With

        Try
            cmd.ExecuteNonQuery()
        Catch e As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, e), e)
        Catch e As Exception
            Throw e
        End Try
    End Sub

    ''' <summary>
    ''' Same binding as _incluir but with the update SQL. Both the key codes and the data columns
    ''' come from the same object, so the codes identify the row being changed.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef AlmoxarifadoBO As AlmoxarifadoBO) Implements IAlmoxarifadoDAL._alterar

        Dim cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With AlmoxarifadoBO

            If (.CdAlmoxarifado <> Nothing) Then
                cmd.Parameters("@Cd_Almoxarifado").Value = .CdAlmoxarifado
            Else
                cmd.Parameters("@Cd_Almoxarifado").Value = DBNull.Value
            End If

            If (.CdPessoaUsuaria <> Nothing) Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If

            If (Not IsDBNull(.IcSincronizado)) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If

            If (.NmAlmoxarifado IsNot Nothing) Then
                cmd.Parameters("@Nm_Almoxarifado").Value = .NmAlmoxarifado
            Else
                cmd.Parameters("@Nm_Almoxarifado").Value = DBNull.Value
            End If

        End With

        Try
            cmd.ExecuteNonQuery()
        Catch e As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, e), e)
        Catch e As Exception
            Throw e
        End Try
    End Sub


    ''' <summary>
    ''' Deletes by the two codes. The builder receives the codes but only declares the parameters,
    ''' so the values are assigned here.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdAlmoxarifado As Integer, ByRef CdPessoaUsuaria As Integer) _
        Implements IAlmoxarifadoDAL._excluir
        Dim cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdAlmoxarifado, CdPessoaUsuaria)

        ' Unlike the insert and update paths, there is no zero check here: a zero code is sent as
        ' 0, not NULL.
        cmd.Parameters("@Cd_Almoxarifado").Value = CdAlmoxarifado

        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        Try
            cmd.ExecuteNonQuery()
        Catch e As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, e), e)
        Catch e As Exception
            Throw e
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether a record exists for the codes, binding them with the same zero-means-absent
    ''' rule as the reads.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdAlmoxarifado As Integer, ByRef CdPessoaUsuaria As Integer) _
        As Boolean Implements IAlmoxarifadoDAL._existe
        Dim sql As String = AlmoxarifadoDALSQL._existeSQLSelect(CdAlmoxarifado, CdPessoaUsuaria)
        Dim cmd As SqlCommand = New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

        If CdAlmoxarifado <> Nothing Then
            With cmd
                .Parameters.Add("@CdAlmoxarifado", SqlDbType.Int)
                .Parameters("@CdAlmoxarifado").Value = CdAlmoxarifado
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' If no row comes back, ExecuteScalar returns Nothing and CType gives a Nothing
            ' string.
            Dim existe As String = CType(cmd.ExecuteScalar(), String)
            ' VB string comparison treats Nothing as equal to String.Empty, so a missing row gives
            ' False and any non-empty first column gives True.
            If (existe <> String.Empty) Then Return True Else Return False
        Catch e As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, e), e)
        Catch e As Exception
            Throw e
        End Try
    End Function


    ''' <summary>
    ''' Runs a parameterless scalar query from the SQL builder and returns its first column as an
    ''' Integer. A missing row (Nothing) converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IAlmoxarifadoDAL._consultarIdentificador
        Dim sql As String = AlmoxarifadoDALSQL._consultarSQLSelectIdentificador()
        Dim cmd As SqlCommand = New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

        Try
            Return CType(cmd.ExecuteScalar(), Integer)
        Catch e As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, e), e)
        Catch e As Exception
            Throw e
        End Try
    End Function

    ''' <summary>
    ''' Returns an integer read for the given codes, again binding only non-zero codes.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdAlmoxarifado As Integer, ByRef CdPessoaUsuaria As Integer) _
        As Integer Implements IAlmoxarifadoDAL._obterNoCheckSum
        Dim sql As String = AlmoxarifadoDALSQL._obterNoCheckSumSQLSelect(CdAlmoxarifado, CdPessoaUsuaria)
        Dim cmd As SqlCommand = New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

        If CdAlmoxarifado <> Nothing Then
            With cmd
                .Parameters.Add("@CdAlmoxarifado", SqlDbType.Int)
                .Parameters("@CdAlmoxarifado").Value = CdAlmoxarifado
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try

            ' The query runs twice: once to test for DBNull and again to read the value. That
            ' means two round trips, and the result could change in between. Returning Nothing
            ' from an Integer function yields 0, so a NULL result and an actual 0 cannot be told
            ' apart.
            If IsDBNull(cmd.ExecuteScalar) Then
                Return Nothing
            Else
                Return CType(cmd.ExecuteScalar(), Integer)
            End If

        Catch e As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, e), e)
        Catch e As Exception
            Throw e
        End Try
    End Function
#End Region 'Funções Obrigatórias

#End Region 'Métodos Privados

#Region "Métodos Obrigatórios"

#Region "Comando de Insert"

    ''' <summary>
    ''' Builds the insert command with all four parameters declared but unset; _incluir assigns the
    ''' values. The fourth argument is the source column name, used only when the command is bound
    ''' to DataTable rows.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        Dim sql As String = AlmoxarifadoDALSQL._consultarSQLInsert()
        Dim cmd As SqlCommand = New SqlCommand(sql, CType(conexao, SqlConnection))

        cmd.Parameters.Add("@Cd_Almoxarifado", SqlDbType.Int, 10, "Cd_Almoxarifado")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ' For fixed-size types such as Bit and Int, SqlClient ignores the size argument.
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        ' With Size 40 on a VarChar, at most 40 characters of the name are sent, so a longer name
        ' is cut off rather than rejected.
        cmd.Parameters.Add("@Nm_Almoxarifado", SqlDbType.VarChar, 40, "Nm_Almoxarifado")

        Return cmd

    End Function

#End Region 'Comando de Insert

#Region "Comando de Update"

    ''' <summary>
    ''' Mirrors _consultarComandoIncluir with the update SQL. The parameter names must stay
    ''' identical, because _alterar assigns them by the same strings.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        Dim sql As String = AlmoxarifadoDALSQL._consultarSQLUpdate()
        Dim cmd As SqlCommand = New SqlCommand(sql, CType(conexao, SqlConnection))

        cmd.Parameters.Add("@Cd_Almoxarifado", SqlDbType.Int, 10, "Cd_Almoxarifado")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Nm_Almoxarifado", SqlDbType.VarChar, 40, "Nm_Almoxarifado")

        Return cmd

    End Function

#End Region 'Comando de Update

#Region "Função de DELETE"

    ''' <summary>
    ''' Declares only the two key parameters for the delete SQL. The code arguments are accepted but
    ''' not used here; _excluir assigns the values afterwards.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdAlmoxarifado As Integer, ByRef CdPessoaUsuaria As Integer) As DbCommand

        Dim sql As String = AlmoxarifadoDALSQL._consultarSQLDelete()
        Dim cmd As SqlCommand = New SqlCommand(sql, CType(conexao, SqlConnection))

        cmd.Parameters.Add("@Cd_Almoxarifado", SqlDbType.Int, 10, "Cd_Almoxarifado")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        Return cmd
    End Function

#End Region 'Função de DELETE

#End Region 'Métodos Obrigatórios

#Region "Métodos SQLs"

#End Region 'Métodos SQLs

End Class 'AlmoxarifadoDALSqlServer
