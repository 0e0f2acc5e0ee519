' Reads and writes the rows of CT-e correction-letter use conditions on SQL Server through
' ICondicaoDeUsoCorrecaoCteDAL. Read methods get SQL text from CondicaoDeUsoCorrecaoCteDALSQL,
' built from the same key values they receive, and then bind as Int parameters only the keys that
' are non-zero. Write methods take a prepared command from one of the three private builders at
' the end and fill its parameters from a BO or from the keys. Every command runs on the connection
' held by the BancoDeDados passed in, so the caller owns opening it, any transaction, and closing
' it. Each method that executes a command rethrows a SqlException as ExecuteSqlException.
Imports System.Data.SqlClient
Imports System.Data.Common
Imports BriviLio.Valor.Comum

Public Class CondicaoDeUsoCorrecaoCteDALSqlServer
    Implements ICondicaoDeUsoCorrecaoCteDAL

    ''' <summary>
    ''' Returns an open reader over the rows matching the optional keys, and a zero key binds no
    ''' value. The reader keeps the connection busy, so the caller must close it before running
    ''' another command on that connection, unless multiple active result sets are enabled.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCondecaoDeUsoCorrecaoCte As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As DbDataReader Implements ICondicaoDeUsoCorrecaoCteDAL._consultar
        '-------------------------------------------------------
        'Descrição: Consultar Condição de uso da Carta de correção do Cte
        '-------------------------------------------------------
        Dim SQL As String = CondicaoDeUsoCorrecaoCteDALSQL._consultarSQLSelect(CdCondecaoDeUsoCorrecaoCte, CdPessoaUsuaria)
        '--- INICIO DA ROTINA ---
        Dim sqlCommand As New SqlCommand(SQL, BDados.Conexao)
        '---------------------------------------------------
        '--- setando parâmetros
        '-------------------------------
        If CdCondecaoDeUsoCorrecaoCte <> 0 Then
            ' The SQL text was built from these same arguments, so the placeholders here, written
            ' without the underscore used by the insert, update and delete commands, must match
            ' what _consultarSQLSelect emits. A placeholder with no matching parameter makes SQL
            ' Server reject the command.
            With sqlCommand
                .Parameters.Add("@CdCondecaoDeUsoCorrecaoCte", SqlDbType.Int)
                .Parameters("@CdCondecaoDeUsoCorrecaoCte").Value = CdCondecaoDeUsoCorrecaoCte
            End With
        End If
        ' Independent of the first key: with only CdPessoaUsuaria = 7, just @CdPessoaUsuaria is
        ' bound.
        If CdPessoaUsuaria <> 0 Then
            With sqlCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        '-------------------------------
        '--- executando
        '-------------------------------
        Try
            ' ExecuteReader needs BDados.Conexao to be open already; a closed connection raises
            ' InvalidOperationException, which the second Catch passes on.
            Dim dr As SqlDataReader = sqlCommand.ExecuteReader()

            Return dr

        Catch ex As SqlException
            ' The new message is built by MergeSqlEParametro from the command and the error, and
            ' the SqlException is kept as the inner exception.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
        '--- FIM DA ROTINA ---
    End Function

    ''' <summary>
    ''' Same binding rule and error handling as _consultar, but the text comes from _obterSQLSelect.
    ''' The ByRef keys are only read here, never assigned.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdCondecaoDeUsoCorrecaoCte As Int32, ByRef CdPessoaUsuaria As Int32) As System.Data.Common.DbDataReader Implements ICondicaoDeUsoCorrecaoCteDAL._obter
        '-------------------------------------------------------
        'Descrição: Obter Condição de uso da Carta de correção do Cte
        '-------------------------------------------------------
        Dim SQL As String = CondicaoDeUsoCorrecaoCteDALSQL._obterSQLSelect(CdCondecaoDeUsoCorrecaoCte, CdPessoaUsuaria)
        '--- INICIO DA ROTINA ---
        Dim sqlCommand As New SqlCommand(SQL, BDados.Conexao)
        '---------------------------------------------------
        '--- setando parâmetros
        '-------------------------------
        If CdCondecaoDeUsoCorrecaoCte <> 0 Then
            With sqlCommand
                .Parameters.Add("@CdCondecaoDeUsoCorrecaoCte", SqlDbType.Int)
                .Parameters("@CdCondecaoDeUsoCorrecaoCte").Value = CdCondecaoDeUsoCorrecaoCte
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With sqlCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        '-------------------------------
        '--- executando
        '-------------------------------
        Try
            Dim dr As SqlDataReader = sqlCommand.ExecuteReader()

            Return dr

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
        '--- FIM DA ROTINA ---
    End Function

    ''' <summary>
    ''' Inserts one row from the BO with the command from _consultarComandoIncluir. Each unset field
    ''' goes to the database as NULL: zero for either Int key, Nothing for the description. For
    ''' example, a BO with CdPessoaUsuaria = 0 stores NULL, not 0.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef CondicaoDeUsoCorrecaoCteBO As CondicaoDeUsoCorrecaoCteBO) Implements ICondicaoDeUsoCorrecaoCteDAL._incluir
        '-------------------------------------------------------
        'Descrição: Incluir Condição de uso da Carta de correção do Cte
        '-------------------------------------------------------
        '--- INICIO DA ROTINA ---
        Dim sqlCommand As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With CondicaoDeUsoCorrecaoCteBO
            If .CdCondecaoDeUsoCorrecaoCte <> 0 Then
                sqlCommand.Parameters("@Cd_CondecaoDeUsoCorrecaoCte").Value = .CdCondecaoDeUsoCorrecaoCte
            Else
                sqlCommand.Parameters("@Cd_CondecaoDeUsoCorrecaoCte").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                sqlCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                sqlCommand.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' Only Nothing becomes NULL, and an empty string is sent as an empty VarChar. Text
            ' longer than the 2000 size declared in the builder is cut to that size by SqlClient.
            If .DsCondicaoDeUsoCorrecaoCte IsNot Nothing Then
                sqlCommand.Parameters("@Ds_CondicaoDeUsoCorrecaoCte").Value = .DsCondicaoDeUsoCorrecaoCte
            Else
                sqlCommand.Parameters("@Ds_CondicaoDeUsoCorrecaoCte").Value = Convert.DBNull
            End If
            ' IsDBNull is true only for DBNull.Value itself, so any other value, False included,
            ' is sent as it stands.
            If Not IsDBNull(.IcSincronizado) Then
                sqlCommand.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                sqlCommand.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
        End With

        Try
            ' The affected-row count is discarded, so the caller gets no sign of how many rows
            ' changed.
            sqlCommand.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
        '--- FIM DA ROTINA ---
    End Sub

    ''' <summary>
    ''' Same field-to-NULL mapping as _incluir, but with the update command. The keys travel in the
    ''' same named parameters as the new values, so the text from _consultarSQLUpdate decides which
    ''' of them select the row.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef CondicaoDeUsoCorrecaoCteBO As CondicaoDeUsoCorrecaoCteBO) Implements ICondicaoDeUsoCorrecaoCteDAL._alterar
        '-------------------------------------------------------
        'Descrição: Alterar Condição de uso da Carta de correção do Cte
        '-------------------------------------------------------
        '--- INICIO DA ROTINA ---
        Dim sqlCommand As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With CondicaoDeUsoCorrecaoCteBO
            If .CdCondecaoDeUsoCorrecaoCte <> 0 Then
                sqlCommand.Parameters("@Cd_CondecaoDeUsoCorrecaoCte").Value = .CdCondecaoDeUsoCorrecaoCte
            Else
                sqlCommand.Parameters("@Cd_CondecaoDeUsoCorrecaoCte").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                sqlCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                sqlCommand.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .DsCondicaoDeUsoCorrecaoCte IsNot Nothing Then
                sqlCommand.Parameters("@Ds_CondicaoDeUsoCorrecaoCte").Value = .DsCondicaoDeUsoCorrecaoCte
            Else
                sqlCommand.Parameters("@Ds_CondicaoDeUsoCorrecaoCte").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                sqlCommand.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                sqlCommand.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
        End With

        Try
            ' The count is discarded, so an update that matches no row completes without error.
            sqlCommand.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
        '--- FIM DA ROTINA ---
    End Sub

    ''' <summary>
    ''' Deletes by both keys. Unlike the other methods, a zero key is bound as the value 0 rather
    ''' than NULL or left out.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCondecaoDeUsoCorrecaoCte As Integer, ByRef CdPessoaUsuaria As Integer) Implements ICondicaoDeUsoCorrecaoCteDAL._excluir
        '-------------------------------------------------------
        'Descrição: Excluir Condição de uso da Carta de correção do Cte
        '-------------------------------------------------------
        '--- INICIO DA ROTINA ---
        Dim sqlCommand As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdCondecaoDeUsoCorrecaoCte, CdPessoaUsuaria)

        ' The builder only declares these parameters, so their values must be assigned here before
        ' execution.
        sqlCommand.Parameters("@Cd_CondecaoDeUsoCorrecaoCte").Value = CdCondecaoDeUsoCorrecaoCte
        sqlCommand.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        Try
            sqlCommand.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
        '--- FIM DA ROTINA ---
    End Sub

    ''' <summary>
    ''' Returns True when the scalar query yields a non-empty value. The scalar is converted
    ''' implicitly to String, so a returned key 5 becomes "5", which is non-empty, giving True.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdCondecaoDeUsoCorrecaoCte As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements ICondicaoDeUsoCorrecaoCteDAL._existe
        '-------------------------------------------------------
        'Descrição: Verifica se existe Condição de uso da Carta de correção do Cte
        '-------------------------------------------------------
        Dim SQL As String = CondicaoDeUsoCorrecaoCteDALSQL._existeSQLSelect(CdCondecaoDeUsoCorrecaoCte, CdPessoaUsuaria)
        '--- INICIO DA ROTINA ---
        Dim sqlCommand As New SqlCommand(SQL, BDados.Conexao)
        '---------------------------------------------------
        '--- setando parâmetros
        '-------------------------------
        If CdCondecaoDeUsoCorrecaoCte <> 0 Then
            With sqlCommand
                .Parameters.Add("@CdCondecaoDeUsoCorrecaoCte", SqlDbType.Int)
                .Parameters("@CdCondecaoDeUsoCorrecaoCte").Value = CdCondecaoDeUsoCorrecaoCte
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With sqlCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        '-------------------------------
        '--- executando
        '-------------------------------
        Try
            Dim retorno As String = sqlCommand.ExecuteScalar()

            ' When no row comes back, ExecuteScalar returns Nothing, and VB string comparison
            ' treats Nothing as equal to String.Empty, so that case returns False.
            If retorno <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
        '--- FIM DA ROTINA ---
    End Function

    ''' <summary>
    ''' Runs the identifier query with no parameters and converts its scalar implicitly to Integer
    ''' for the caller.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ICondicaoDeUsoCorrecaoCteDAL._consultarIdentificador
        '-------------------------------------------------------
        'Descrição: Consultar Condição de uso da Carta de correção do Cte
        '-------------------------------------------------------
        Dim SQL As String = CondicaoDeUsoCorrecaoCteDALSQL._consultarSQLSelectIdentificador
        Dim sqlCommand As New SqlCommand(SQL, BDados.Conexao)

        '--- INICIO DA ROTINA ---
        '-------------------------------
        '--- executando
        '-------------------------------
        Try
            Return sqlCommand.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
        '--- FIM DA ROTINA ---
    End Function

    ''' <summary>
    ''' Returns the checksum for the given keys as Int32, binding non-zero keys the same way as
    ''' _consultar.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCondecaoDeUsoCorrecaoCte As Int32, ByRef CdPessoaUsuaria As Int32) As Int32 Implements ICondicaoDeUsoCorrecaoCteDAL._obterNoCheckSum
        '-------------------------------------------------------
        'Descrição: Obter o nó CheckSum de uma Condição de uso da Carta de correção do Cte
        '-------------------------------------------------------
        Dim SQL As String = CondicaoDeUsoCorrecaoCteDALSQL._obterNoCheckSumSQLSelect(CdCondecaoDeUsoCorrecaoCte, CdPessoaUsuaria)
        '--- INICIO DA ROTINA ---
        Dim sqlCommand As New SqlCommand(SQL, BDados.Conexao)
        '---------------------------------------------------
        '--- setando parâmetros
        '-------------------------------
        If CdCondecaoDeUsoCorrecaoCte <> 0 Then
            With sqlCommand
                .Parameters.Add("@CdCondecaoDeUsoCorrecaoCte", SqlDbType.Int)
                .Parameters("@CdCondecaoDeUsoCorrecaoCte").Value = CdCondecaoDeUsoCorrecaoCte
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With sqlCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        '-------------------------------
        '--- executando
        '-------------------------------
        Try
            ' A DBNull result maps to 0.
            If IsDBNull(sqlCommand.ExecuteScalar()) Then
                Return 0
            End If

            ' The scalar is converted implicitly to Int32 on return.
            Return sqlCommand.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
        '--- FIM DA ROTINA ---
    End Function

    ''' <summary>
    ''' Builds the insert command with its four parameters declared but no values set; _incluir
    ''' assigns every one before executing. The names carry an underscore and must match the
    ''' placeholders in _consultarSQLInsert. The fourth argument is the source column, which only a
    ''' DataAdapter reading from a DataRow uses; here values are set directly.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        '-------------------------------------------------------
        'Descrição: Define o comando de incluir uma Condição de uso da Carta de correção do Cte
        '-------------------------------------------------------
        '--- INICIO DA ROTINA ---
        Dim comando As String = CondicaoDeUsoCorrecaoCteDALSQL._consultarSQLInsert
        ' The SqlCommand constructor takes a SqlConnection, so the DbConnection passed in must
        ' actually be one.
        Dim sqlCommand As New SqlCommand(comando, conexao)

        '--- parâmetros
        sqlCommand.Parameters.Add("@Cd_CondecaoDeUsoCorrecaoCte", SqlDbType.Int, 10, "Cd_CondecaoDeUsoCorrecaoCte")
        ' SqlClient ignores the size for fixed-length types such as Int and Bit, so the 10 and the
        ' 6 have no effect.
        sqlCommand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ' 2000 is the most characters sent for the description; longer text is truncated, not
        ' rejected.
        sqlCommand.Parameters.Add("@Ds_CondicaoDeUsoCorrecaoCte", SqlDbType.VarChar, 2000, "Ds_CondicaoDeUsoCorrecaoCte")
        sqlCommand.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        ' Returned unexecuted, bound to the caller's connection.
        Return sqlCommand
        '--- FIM DA ROTINA ---
    End Function

    ''' <summary>
    ''' Same four parameters as the insert command, with the text from _consultarSQLUpdate, so
    ''' _alterar can reuse the insert's value mapping.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        '-------------------------------------------------------
        'Descrição: Define o comando de atualizar uma Condição de uso da Carta de correção do Cte
        '-------------------------------------------------------
        '--- INICIO DA ROTINA ---
        Dim comando As String = CondicaoDeUsoCorrecaoCteDALSQL._consultarSQLUpdate
        Dim sqlCommand As New SqlCommand(comando, conexao)

        '--- parâmetros
        sqlCommand.Parameters.Add("@Cd_CondecaoDeUsoCorrecaoCte", SqlDbType.Int, 10, "Cd_CondecaoDeUsoCorrecaoCte")
        sqlCommand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        sqlCommand.Parameters.Add("@Ds_CondicaoDeUsoCorrecaoCte", SqlDbType.VarChar, 2000, "Ds_CondicaoDeUsoCorrecaoCte")
        sqlCommand.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return sqlCommand
        '--- FIM DA ROTINA ---
    End Function

    ''' <summary>
    ''' The key arguments are not used while building; _excluir assigns both values after it
    ''' receives the command.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdCondecaoDeUsoCorrecaoCte As Integer, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbCommand
        '-------------------------------------------------------
        'Descrição: Define o comando de excluir uma Condição de uso da Carta de correção do Cte
        '-------------------------------------------------------
        '--- INICIO DA ROTINA ---
        Dim comando As String = CondicaoDeUsoCorrecaoCteDALSQL._consultarSQLDelete
        ' The text comes from _consultarSQLDelete and must use the same underscored placeholder
        ' names declared below.
        Dim sqlCommand As New SqlCommand(comando, conexao)

        '--- parâmetros
        sqlCommand.Parameters.Add("@Cd_CondecaoDeUsoCorrecaoCte", SqlDbType.Int, 10, "Cd_CondecaoDeUsoCorrecaoCte")
        sqlCommand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        Return sqlCommand
        '--- FIM DA ROTINA ---
    End Function

End Class
