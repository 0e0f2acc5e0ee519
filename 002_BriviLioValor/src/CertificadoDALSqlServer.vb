' Reads and writes certificate rows in SQL Server, keyed by a person-user code and a certificate
' description. Each query method gets its SQL text from CertificadoDALSQL, passing it the filter
' values it received, then binds only the filters that hold a value and runs the command on the
' connection held by BancoDeDados. Insert and update instead take a command with a fixed set of
' typed parameters from a private helper and fill every parameter from a CertificadoBO. Any
' SqlException is rewrapped in ExecuteSqlException with text merged from the command and the
' error. Readers are returned open, so the caller must read and close them.
Imports BriviLio.Valor.Comum.Conversor
Public Class CertificadoDALSqlServer
    Implements ICertificadoDAL

    ''' <summary>
    ''' Both filters are optional: a zero code or a blank description means that filter is left out.
    ''' Returns an open reader over every matching row.
    ''' </summary>
    Private Function ICertificadoDAL_consultar(ByRef BDados As BancoDeDados, _
                                               Optional CdPessoaUsuaria As Integer = Nothing, _
                                               Optional DsCertificado As String = "") As System.Data.Common.DbDataReader Implements ICertificadoDAL._consultar
        Dim Sql As String
        Dim Cmd As SqlClient.SqlCommand

        ' The SQL text is built from the same two values, so the placeholders it contains must
        ' follow the same tests used below to bind parameters; if one side changes alone, a
        ' placeholder is left unbound or an unused parameter is sent.
        Sql = CertificadoDALSQL._consultarSQLSelect(CdPessoaUsuaria, DsCertificado)

        Cmd = New SqlClient.SqlCommand(Sql, BDados.Conexao)

        ' For an Integer, Nothing is 0, so a code of 0 adds no parameter and is treated as "no
        ' filter" rather than as a real code.
        If CdPessoaUsuaria <> Nothing Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' Whitespace-only text counts as empty, but a non-blank value is bound untrimmed, so " ABC
        ' " is sent with its spaces.
        If DsCertificado.Trim <> "" Then
            With Cmd
                .Parameters.Add("@DsCertificado", SqlDbType.VarChar)
                .Parameters("@DsCertificado").Value = DsCertificado
            End With
        End If

        Try
            Return Cmd.ExecuteReader()
        Catch ex As SqlClient.SqlException
            ' The SQL text and parameter values are kept in the new exception's message, with the
            ' original error as its inner exception.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Uses the same filter rules as consultar, but both values must be given and the SQL comes
    ''' from the separate obter builder.
    ''' </summary>
    Private Function ICertificadoDAL_obter(ByRef BDados As BancoDeDados, _
                                           ByRef CdPessoaUsuaria As Integer, _
                                           ByRef DsCertificado As String) As System.Data.Common.DbDataReader Implements ICertificadoDAL._obter
        Dim Sql As String
        Dim Cmd As SqlClient.SqlCommand

        Sql = CertificadoDALSQL._obterSQLSelect(CdPessoaUsuaria, DsCertificado)

        Cmd = New SqlClient.SqlCommand(Sql, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DsCertificado.Trim <> "" Then
            With Cmd
                .Parameters.Add("@DsCertificado", SqlDbType.VarChar)
                .Parameters("@DsCertificado").Value = DsCertificado
            End With
        End If

        Try
            Return Cmd.ExecuteReader()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Has three filters, each skipped when empty or zero. A Nothing computer name or series fails
    ''' at Trim before any SQL runs.
    ''' </summary>
    Private Function ICertificadoDAL_obterCertificadoComBaseNoCompatador(ByRef BDados As BancoDeDados, _
                                                                              CdPessoaUsuaria As Integer, _
                                                                              NmComputador As String, _
                                                                              DsSerie As String) As System.Data.Common.DbDataReader Implements ICertificadoDAL._obterCertificadoComBaseNoCompatador
        Dim Sql As String
        Dim Cmd As SqlClient.SqlCommand

        Sql = CertificadoDALSQL._obterCertificadoComBaseNoCompatadorSQL(CdPessoaUsuaria, NmComputador, DsSerie)

        Cmd = New SqlClient.SqlCommand(Sql, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NmComputador.Trim <> "" Then
            With Cmd
                .Parameters.Add("@NmComputador", SqlDbType.VarChar)
                .Parameters("@NmComputador").Value = NmComputador
            End With
        End If

        If DsSerie.Trim <> "" Then
            With Cmd
                .Parameters.Add("@DsSerie", SqlDbType.VarChar)
                .Parameters("@DsSerie").Value = DsSerie
            End With
        End If

        Try
            Return Cmd.ExecuteReader()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Inserts one row from the business object. Empty values become database NULL, but each field
    ''' uses its own test for "empty".
    ''' </summary>
    Private Sub ICertificadoDAL_incluir(ByRef BDados As BancoDeDados, ByRef CertificadoBO As CertificadoBO) Implements ICertificadoDAL._incluir
        Dim Cmd As System.Data.Common.DbCommand

        Cmd = Me._consultarComandoIncluir(BDados.Conexao)

        With CertificadoBO

            ' A code of 0 is stored as NULL, not as 0.
            If .CdPessoaUsuaria <> Nothing Then
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            ' In Visual Basic, string comparison treats Nothing as equal to "", so both a Nothing
            ' and an empty description are stored as NULL.
            If .DsCertificado <> String.Empty Then
                Cmd.Parameters("@Ds_Certificado").Value = .DsCertificado
            Else
                Cmd.Parameters("@Ds_Certificado").Value = Convert.DBNull
            End If

            ' Unlike the description, only Nothing becomes NULL here; an empty token is written as
            ' an empty string.
            If .DsToken1 IsNot Nothing Then
                Cmd.Parameters("@Ds_Token1").Value = .DsToken1
            Else
                Cmd.Parameters("@Ds_Token1").Value = Convert.DBNull
            End If

            If .DsToken2 IsNot Nothing Then
                Cmd.Parameters("@Ds_Token2").Value = .DsToken2
            Else
                Cmd.Parameters("@Ds_Token2").Value = Convert.DBNull
            End If

            ' A Nothing flag is not DBNull, so it takes the first branch and its value is assigned
            ' as given.
            If Not IsDBNull(.IcSincronizado) Then
                Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If


        End With

        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Fills the update command with exactly the same NULL rules as incluir; the key columns are
    ''' sent among the five values, and the SQL text decides which row they match.
    ''' </summary>
    Private Sub ICertificadoDAL_alterar(ByRef BDados As BancoDeDados, ByRef CertificadoBO As CertificadoBO) Implements ICertificadoDAL._alterar
        Dim Cmd As System.Data.Common.DbCommand

        Cmd = Me._consultarComandoAtualizar(BDados.Conexao)

        With CertificadoBO

            If .CdPessoaUsuaria <> Nothing Then
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .DsCertificado <> String.Empty Then
                Cmd.Parameters("@Ds_Certificado").Value = .DsCertificado
            Else
                Cmd.Parameters("@Ds_Certificado").Value = Convert.DBNull
            End If

            If .DsToken1 IsNot Nothing Then
                Cmd.Parameters("@Ds_Token1").Value = .DsToken1
            Else
                Cmd.Parameters("@Ds_Token1").Value = Convert.DBNull
            End If

            If .DsToken2 IsNot Nothing Then
                Cmd.Parameters("@Ds_Token2").Value = .DsToken2
            Else
                Cmd.Parameters("@Ds_Token2").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

        End With

        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Both key values are always bound as given, with no NULL conversion, so a code of 0 or an
    ''' empty description is sent literally.
    ''' </summary>
    Private Sub ICertificadoDAL_excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsCertificado As String) Implements ICertificadoDAL._excluir
        Dim Cmd As System.Data.Common.DbCommand

        Cmd = Me._consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, DsCertificado)

        Cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        Cmd.Parameters("@Ds_Certificado").Value = DsCertificado

        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' True when the query's first column in its first row holds non-empty text.
    ''' </summary>
    Private Function ICertificadoDAL_existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsCertificado As String) As Boolean Implements ICertificadoDAL._existe
        Dim Sql As String
        Dim Cmd As SqlClient.SqlCommand
        Dim Ds_Certificado As String

        Sql = CertificadoDALSQL._existeSQLSelect(CdPessoaUsuaria, DsCertificado)

        Cmd = New SqlClient.SqlCommand(Sql, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DsCertificado.Trim <> "" Then
            With Cmd
                .Parameters.Add("@DsCertificado", SqlDbType.VarChar)
                .Parameters("@DsCertificado").Value = DsCertificado
            End With
        End If

        Try
            ' With no matching row, ExecuteScalar gives Nothing. It converts to a Nothing string,
            ' which compares equal to String.Empty, so the method returns False.
            Ds_Certificado = Cmd.ExecuteScalar
            If Ds_Certificado <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the single value of a query that takes no parameters, converted to Integer.
    ''' </summary>
    Private Function ICertificadoDAL_consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ICertificadoDAL._consultarIdentificador
        Dim Sql As String
        Dim Cmd As SqlClient.SqlCommand

        Sql = CertificadoDALSQL._consultarSQLSelectIdentificador

        Cmd = New SqlClient.SqlCommand(Sql, BDados.Conexao)

        Try
            ' No row gives Nothing, which converts to 0.
            Return Cmd.ExecuteScalar
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns a numeric value for one certificate, or 0 when the query yields NULL.
    ''' </summary>
    Private Function ICertificadoDAL_obterNoCheckSum(ByRef BDados As BancoDeDados, _
                                                     ByRef CdPessoaUsuaria As Integer, _
                                                     ByRef DsCertificado As String) As Integer Implements ICertificadoDAL._obterNoCheckSum
        Dim Sql As String
        Dim Cmd As SqlClient.SqlCommand

        Sql = CertificadoDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, DsCertificado)

        Cmd = New SqlClient.SqlCommand(Sql, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DsCertificado.Trim <> "" Then
            With Cmd
                .Parameters.Add("@DsCertificado", SqlDbType.VarChar)
                .Parameters("@DsCertificado").Value = DsCertificado
            End With
        End If

        Try
            ' The query runs twice: once here only to test for DBNull, and once more below to
            ' obtain the value that is returned.
            If IsDBNull(Cmd.ExecuteScalar) Then
                Return 0
            Else
                ' If no row matches, this yields Nothing rather than DBNull, which also converts
                ' to 0.
                Return Cmd.ExecuteScalar
            End If
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Declares the five typed parameters that incluir looks up by name. The SQL text must use
    ''' exactly these placeholder names, or the lookups and execution fail.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim Sql As String
        Dim Cmd As SqlClient.SqlCommand

        Sql = CertificadoDALSQL._consultarSQLInsert

        Cmd = New SqlClient.SqlCommand(Sql, conexao)

        Cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Cmd.Parameters.Add("@Ds_Certificado", SqlDbType.VarChar, 100, "Ds_Certificado")
        ' SqlParameter cuts input strings longer than Size, so a 10-character token is stored as
        ' its first 6 characters.
        Cmd.Parameters.Add("@Ds_Token1", SqlDbType.VarChar, 6, "Ds_Token1")
        Cmd.Parameters.Add("@Ds_Token2", SqlDbType.VarChar, 100, "Ds_Token2")
        Cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return Cmd

    End Function

    ''' <summary>
    ''' Has the same parameter names, types and sizes as the insert command, so incluir and alterar
    ''' can fill both the same way.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim Sql As String
        Dim Cmd As SqlClient.SqlCommand

        Sql = CertificadoDALSQL._consultarSQLUpdate

        Cmd = New SqlClient.SqlCommand(Sql, conexao)

        Cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Cmd.Parameters.Add("@Ds_Certificado", SqlDbType.VarChar, 100, "Ds_Certificado")
        Cmd.Parameters.Add("@Ds_Token1", SqlDbType.VarChar, 6, "Ds_Token1")
        Cmd.Parameters.Add("@Ds_Token2", SqlDbType.VarChar, 100, "Ds_Token2")
        Cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return Cmd

    End Function

    ''' <summary>
    ''' Declares only the two key parameters, which excluir then sets.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Data.Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef DsCertificado As String) As System.Data.Common.DbCommand
        Dim Sql As String
        Dim Cmd As SqlClient.SqlCommand

        Sql = CertificadoDALSQL._consultarSQLDelete

        Cmd = New SqlClient.SqlCommand(Sql, conexao)

        Cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Cmd.Parameters.Add("@Ds_Certificado", SqlDbType.VarChar, 100, "Ds_Certificado")

        Return Cmd
    End Function

End Class
