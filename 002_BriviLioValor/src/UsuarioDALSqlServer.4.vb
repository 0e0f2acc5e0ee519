' Runs SQL Server reads and writes for user records over the open connection held by the
' BancoDeDados each method receives; the caller must open that connection first, since ADO.NET
' commands fail on a closed one. Each method gets SQL text from UsuarioDALSQL or a prepared
' command from another member of this class, binds the integer codes, and runs it as a non-query,
' scalar or reader. No state is kept between calls. Every method wraps a SqlException in
' ExecuteSqlException, with a message built by ParaString.MergeSqlEParametro from the command and
' the error and the original as inner exception, and rethrows any other exception.
Imports BriviLio.Valor.Comum.Conversor

Partial Public Class UsuarioDALSqlServer
    Implements IUsuarioDAL

    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdUsuario As Integer) Implements IUsuarioDAL._excluir

        Dim cmd As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdUsuario)

        With cmd

            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@Cd_Usuario").Value = CdUsuario

            Try
                .ExecuteNonQuery()
            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' The SQL text is built from the two codes, so it can match the optional parameters bound
    ''' below.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdUsuario As Integer) As Boolean Implements IUsuarioDAL._existe

        Dim sSqlSelect As String

        sSqlSelect = UsuarioDALSQL._existeSQLSelect(CdPessoaUsuaria, CdUsuario)

        Dim cmd As New SqlClient.SqlCommand(sSqlSelect, BDados.Conexao)

        ' VB treats a nonzero Integer as True, so each parameter is added only when its code is
        ' not zero; with CdUsuario = 0 the command carries @CdPessoaUsuaria alone.
        If CdPessoaUsuaria Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdUsuario Then
            With cmd
                .Parameters.Add("@CdUsuario", SqlDbType.Int)
                .Parameters("@CdUsuario").Value = CdUsuario
            End With
        End If

        Try
            ' With no row ExecuteScalar gives Nothing, and VB string comparison treats Nothing as
            ' equal to String.Empty, so a missing row returns False; any first column that
            ' converts to non-empty text returns True.
            Dim sRetorno As String = cmd.ExecuteScalar

            If sRetorno <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the scalar from the identifier query, converted to Integer on return.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IUsuarioDAL._consultarIdentificador

        Dim sSqlSelect As String

        sSqlSelect = UsuarioDALSQL._consultarSQLSelectIdentificador()

        Dim cmd As New SqlClient.SqlCommand(sSqlSelect, BDados.Conexao)

        Try
            Return cmd.ExecuteScalar

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Binds the codes only when nonzero, like _existe, and returns the scalar as an Integer.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdUsuario As Integer) As Integer Implements IUsuarioDAL._obterNoCheckSum
        Dim sSqlSelect As String

        sSqlSelect = UsuarioDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdUsuario)

        Dim cmd As New SqlClient.SqlCommand(sSqlSelect, BDados.Conexao)

        If CdPessoaUsuaria Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdUsuario Then
            With cmd
                .Parameters.Add("@CdUsuario", SqlDbType.Int)
                .Parameters("@CdUsuario").Value = CdUsuario
            End With
        End If

        Try
            ' A NULL scalar, such as an aggregate over no rows, maps to 0 rather than failing the
            ' Integer conversion.
            If IsDBNull(cmd.ExecuteScalar) Then
                Return 0
            Else
                Return cmd.ExecuteScalar
            End If

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Uses the prepared command from _obterComandoCheckSumDeRegistroPAF, which must define both
    ''' named parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef UsuarioBO As UsuarioBO) Implements IUsuarioDAL._atualizarCheckSumDeRegistroPAF

        Dim cmd As Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With cmd

            With UsuarioBO
                ' A zero code is sent as SQL NULL instead of 0; for example CdPessoaUsuaria = 5
                ' and CdUsuario = 0 bind 5 and NULL.
                If .CdPessoaUsuaria Then
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
                End If
                If .CdUsuario Then
                    cmd.Parameters("@Cd_Usuario").Value = .CdUsuario
                Else
                    cmd.Parameters("@Cd_Usuario").Value = DBNull.Value
                End If
            End With

            Try
                .ExecuteNonQuery()

            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Runs the prepared table-checksum update command, which needs no parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IUsuarioDAL._atualizarCheckSumDeTabelaPAF
        Dim cmd As Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        With cmd

            Try
                .ExecuteNonQuery()

            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Reports whether the table checksum query found nothing wrong.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IUsuarioDAL._validarCheckSumDeTabelaPAF
        Dim sSqlSelect As String
        sSqlSelect = UsuarioDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        Dim cmd As New SqlClient.SqlCommand(sSqlSelect, BDados.Conexao)

        Dim Ret As Boolean = False
        Try
            ' The scalar is compared with 0 by late-bound conversion; only a result of 0 gives
            ' True, so a result of 3 leaves Ret False.
            If cmd.ExecuteScalar = 0 Then
                Ret = True
            End If
            Return Ret
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same zero-to-NULL binding as _atualizarCheckSumDeRegistroPAF, so validation and update
    ''' receive the same key values.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef UsuarioBO As UsuarioBO) As Boolean Implements IUsuarioDAL._validarCheckSumDeRegistroPAF
        Dim sSqlSelect As String
        sSqlSelect = UsuarioDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        Dim cmd As New SqlClient.SqlCommand(sSqlSelect, BDados.Conexao)

        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
        cmd.Parameters.Add("@Cd_Usuario", SqlDbType.Int)

        With UsuarioBO
            If .CdPessoaUsuaria Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If
            If .CdUsuario Then
                cmd.Parameters("@Cd_Usuario").Value = .CdUsuario
            Else
                cmd.Parameters("@Cd_Usuario").Value = DBNull.Value
            End If
        End With

        ' Ret starts as False by Boolean default and turns True only when the scalar is 0.
        Dim Ret As Boolean
        Try
            If cmd.ExecuteScalar = 0 Then
                Ret = True
            End If
            Return Ret
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Both codes are always bound, zero included, unlike the optional binding in _existe.
    ''' </summary>
    Private Function _obterNomeEUsuarioAtravesDoCaixa(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdCaixa As Integer) As Common.DbDataReader Implements IUsuarioDAL._obterNomeEUsuarioAtravesDoCaixa
        Dim sSqlSelect As String
        sSqlSelect = UsuarioDALSQL._obterNomeEUsuarioAtravesDoCaixaSQL()

        Dim cmd As New SqlClient.SqlCommand(sSqlSelect, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@CdCaixa", SqlDbType.Int)
            .Parameters("@CdCaixa").Value = CdCaixa
        End With

        Try
            Dim rd As SqlClient.SqlDataReader

            ' The reader is returned still open, and the caller owns closing it; until then the
            ' connection is busy, and another command on it fails unless the connection allows
            ' multiple active result sets.
            rd = cmd.ExecuteReader()
            Return rd

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Binds both codes unconditionally and returns the scalar converted to Boolean by VB's
    ''' implicit conversion.
    ''' </summary>
    Private Function _verificarSeUsuarioTemPermisaoDeAlterarCaixa(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdFuncionario As Integer) As Boolean Implements IUsuarioDAL._verificarSeUsuarioTemPermisaoDeAlterarCaixa
        Dim sSqlSelect As String
        sSqlSelect = UsuarioDALSQL._verificarSeUsuarioTemPermisaoDeAlterarCaixaSQL()

        Dim cmd As New SqlClient.SqlCommand(sSqlSelect, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@CdFuncionario", SqlDbType.Int)
            .Parameters("@CdFuncionario").Value = CdFuncionario
        End With

        Try
            Return cmd.ExecuteScalar()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the first column of the first row converted to String.
    ''' </summary>
    Private Function _obterVariavelDeAmbienteDoUsuario(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdUsuario As Integer) As String Implements IUsuarioDAL._obterVariavelDeAmbienteDoUsuario
        Dim sSqlSelect As String
        sSqlSelect = UsuarioDALSQL._obterVariavelDeAmbienteDoUsuarioSQL()

        Dim cmd As New SqlClient.SqlCommand(sSqlSelect, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@CdUsuario", SqlDbType.Int)
            .Parameters("@CdUsuario").Value = CdUsuario
        End With

        Try
            Return cmd.ExecuteScalar()

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Writes the environment-variable text for the given pair of codes through the SQL from
    ''' _salvarVariavelDeAmbienteDoUsuarioSQL.
    ''' </summary>
    Private Sub _salvarVariavelDeAmbienteDoUsuario(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdUsuario As Integer, DsVariavelDeAmbiente As String) Implements IUsuarioDAL._salvarVariavelDeAmbienteDoUsuario
        Dim sSqlSelect As String
        sSqlSelect = UsuarioDALSQL._salvarVariavelDeAmbienteDoUsuarioSQL()

        Dim cmd As New SqlClient.SqlCommand(sSqlSelect, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@CdUsuario", SqlDbType.Int)
            .Parameters("@CdUsuario").Value = CdUsuario
        End With

        With cmd
            ' No size is given for the VarChar parameter, so ADO.NET infers it from the length of
            ' the value assigned.
            .Parameters.Add("@DsVariavelDeAmbiente", SqlDbType.VarChar)
            .Parameters("@DsVariavelDeAmbiente").Value = DsVariavelDeAmbiente
        End With

        Try
            ' Nothing is returned, so a write that matches no rows still succeeds silently.
            cmd.ExecuteNonQuery()

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

End Class
