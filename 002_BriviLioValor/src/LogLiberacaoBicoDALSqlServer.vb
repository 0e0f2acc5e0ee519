' Reads and writes the rows behind LogLiberacaoBicoBO in SQL Server. Each method takes its SQL
' text from a builder function imported from LogLiberacaoBicoDALSQL, wraps it in a SqlCommand on
' the caller's connection, binds the values and runs it. Rows are keyed by the pair
' CdPessoaUsuaria and NoLiberacao. A zero number, an empty string or a default date counts as
' absent: it either drops a filter parameter or is written as DBNull. The write commands come from
' the factories in the Comandos Privados region, which declare the parameters, and the interface
' implementations fill in the values. Any SqlException is rethrown as ExecuteSqlException, with
' the original kept as the inner exception.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.LogLiberacaoBicoDALSQL

''' <summary>
''' The interface methods are all Private, so they can only be reached through an
''' ILogLiberacaoBicoDAL reference. The caller owns BancoDeDados and its connection, which has to be
''' an open SqlConnection when any command runs.
''' </summary>
Public Class LogLiberacaoBicoDALSqlServer
    Implements ILogLiberacaoBicoDAL

    ''' <summary>
    ''' Returns an open reader over the selected rows; the caller has to close it before the same
    ''' connection can run another command. A zero argument means no filter on that key, so calling
    ''' with both left at their default selects with no key filter.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoLiberacao As Integer = 0) As DbDataReader Implements ILogLiberacaoBicoDAL._consultar
        Dim sql As String
        ' The builder receives the same two values as the parameter checks below. Its text may
        ' reference @CdPessoaUsuaria or @NoLiberacao only when the matching value is nonzero;
        ' otherwise SQL Server reports an undeclared variable.
        sql = _consultarSQLSelect(CdPessoaUsuaria, NoLiberacao)

        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        ' An Integer in a condition is True for any nonzero value, so 0 skips the parameter while
        ' values such as 5 or -1 bind it. The select parameters are named without the underscore
        ' used by the insert, update and delete commands.
        If (CdPessoaUsuaria) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

            End With
        End If

        If (NoLiberacao) Then
            With cmd
                .Parameters.Add("@NoLiberacao", SqlDbType.Int)
                .Parameters("@NoLiberacao").Value = NoLiberacao

            End With
        End If

        Try

            Return cmd.ExecuteReader

        Catch ex As SqlException
            ' MergeSqlEParametro builds the message from the command and the error. The
            ' SqlException stays attached as the inner exception so callers can still read its
            ' error number.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Works like _consultar but uses the text from _obterSQLSelect, which is meant for a single
    ''' key pair. Both keys are ByRef, yet the method only reads them.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLiberacao As Integer) As DbDataReader Implements ILogLiberacaoBicoDAL._obter
        Dim sql As String
        sql = _obterSQLSelect(CdPessoaUsuaria, NoLiberacao)

        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        If (CdPessoaUsuaria) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

            End With
        End If

        If (NoLiberacao) Then
            With cmd
                .Parameters.Add("@NoLiberacao", SqlDbType.Int)
                .Parameters("@NoLiberacao").Value = NoLiberacao

            End With
        End If

        Try

            Return cmd.ExecuteReader

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Inserts one row from the business object. Each column gets the object's value, or DBNull
    ''' when the value counts as absent under the per-field rules below.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef LogLiberacaoBicoBO As BriviLio.Valor.LogLiberacaoBicoBO) Implements ILogLiberacaoBicoDAL._incluir

        ' The factory has already declared all eleven parameters, so each assignment below
        ' addresses an existing name; a name that is not declared would throw at assignment.
        Dim cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With LogLiberacaoBicoBO

                ' Numeric code fields use the nonzero test, so a code of 0 is stored as NULL
                ' rather than as 0.
                If (.CdBico) Then

                    cmd.Parameters("@Cd_Bico").Value = .CdBico

                Else
                    cmd.Parameters("@Cd_Bico").Value = Convert.DBNull

                End If

                ' These fields are sent exactly as they are unless they hold DBNull, so a zero
                ' here is stored as 0, unlike the codes tested with nonzero.
                If Not (IsDBNull(.CdCaixa)) Then

                    cmd.Parameters("@Cd_Caixa").Value = .CdCaixa

                Else
                    cmd.Parameters("@Cd_Caixa").Value = Convert.DBNull

                End If

                If (.CdFuncionario) Then

                    cmd.Parameters("@Cd_Funcionario").Value = .CdFuncionario

                Else
                    cmd.Parameters("@Cd_Funcionario").Value = Convert.DBNull

                End If

                If (.CdPessoaUsuaria) Then

                    cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria

                Else
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull

                End If

                ' In VB, Nothing compares equal to String.Empty, so both a missing and an empty
                ' vehicle code become NULL. At most 8 characters are sent, because the parameter
                ' is declared VarChar of size 8.
                If (.CdVeiculo <> String.Empty) Then

                    cmd.Parameters("@Cd_Veiculo").Value = .CdVeiculo

                Else
                    cmd.Parameters("@Cd_Veiculo").Value = Convert.DBNull

                End If

                ' Nothing for a Date is the default DateTime, so an unset date is written as NULL
                ' instead of that default value.
                If (.DtLiberacao <> Nothing) Then

                    cmd.Parameters("@Dt_Liberacao").Value = .DtLiberacao

                Else
                    cmd.Parameters("@Dt_Liberacao").Value = Convert.DBNull

                End If

                If Not (IsDBNull(.IcBaixaAutomatica)) Then

                    cmd.Parameters("@Ic_BaixaAutomatica").Value = .IcBaixaAutomatica

                Else
                    cmd.Parameters("@Ic_BaixaAutomatica").Value = Convert.DBNull

                End If

                If (.NoLiberacao) Then

                    cmd.Parameters("@No_Liberacao").Value = .NoLiberacao

                Else
                    cmd.Parameters("@No_Liberacao").Value = Convert.DBNull

                End If

                If Not (IsDBNull(.NoTipoHardware)) Then

                    cmd.Parameters("@No_TipoHardware").Value = .NoTipoHardware

                Else
                    cmd.Parameters("@No_TipoHardware").Value = Convert.DBNull

                End If

                If Not (IsDBNull(.NoTipoPagamento)) Then

                    cmd.Parameters("@No_TipoPagamento").Value = .NoTipoPagamento

                Else
                    cmd.Parameters("@No_TipoPagamento").Value = Convert.DBNull

                End If

                If Not (IsDBNull(.NoTipoVencimento)) Then

                    cmd.Parameters("@No_TipoVencimento").Value = .NoTipoVencimento

                Else
                    cmd.Parameters("@No_TipoVencimento").Value = Convert.DBNull

                End If

        End With

        Try

            ' The number of affected rows is discarded, so an insert that affects no row raises no
            ' error here.
            cmd.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef LogLiberacaoBicoBO As BriviLio.Valor.LogLiberacaoBicoBO) Implements ILogLiberacaoBicoDAL._alterar

        ' The update factory declares the same eleven parameters as the insert factory, so both
        ' methods fill them identically.
        Dim cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With LogLiberacaoBicoBO

                If (.CdBico) Then

                    cmd.Parameters("@Cd_Bico").Value = .CdBico

                Else
                    cmd.Parameters("@Cd_Bico").Value = Convert.DBNull

                End If

                If Not (IsDBNull(.CdCaixa)) Then

                    cmd.Parameters("@Cd_Caixa").Value = .CdCaixa

                Else
                    cmd.Parameters("@Cd_Caixa").Value = Convert.DBNull

                End If

                If (.CdFuncionario) Then

                    cmd.Parameters("@Cd_Funcionario").Value = .CdFuncionario

                Else
                    cmd.Parameters("@Cd_Funcionario").Value = Convert.DBNull

                End If

                If (.CdPessoaUsuaria) Then

                    cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria

                Else
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull

                End If

                If (.CdVeiculo <> String.Empty) Then

                    cmd.Parameters("@Cd_Veiculo").Value = .CdVeiculo

                Else
                    cmd.Parameters("@Cd_Veiculo").Value = Convert.DBNull

                End If

                If (.DtLiberacao <> Nothing) Then

                    cmd.Parameters("@Dt_Liberacao").Value = .DtLiberacao

                Else
                    cmd.Parameters("@Dt_Liberacao").Value = Convert.DBNull

                End If

                If Not (IsDBNull(.IcBaixaAutomatica)) Then

                    cmd.Parameters("@Ic_BaixaAutomatica").Value = .IcBaixaAutomatica

                Else
                    cmd.Parameters("@Ic_BaixaAutomatica").Value = Convert.DBNull

                End If

                If (.NoLiberacao) Then

                    cmd.Parameters("@No_Liberacao").Value = .NoLiberacao

                Else
                    cmd.Parameters("@No_Liberacao").Value = Convert.DBNull

                End If

                If Not (IsDBNull(.NoTipoHardware)) Then

                    cmd.Parameters("@No_TipoHardware").Value = .NoTipoHardware

                Else
                    cmd.Parameters("@No_TipoHardware").Value = Convert.DBNull

                End If

                If Not (IsDBNull(.NoTipoPagamento)) Then

                    cmd.Parameters("@No_TipoPagamento").Value = .NoTipoPagamento

                Else
                    cmd.Parameters("@No_TipoPagamento").Value = Convert.DBNull

                End If

                If Not (IsDBNull(.NoTipoVencimento)) Then

                    cmd.Parameters("@No_TipoVencimento").Value = .NoTipoVencimento

                Else
                    cmd.Parameters("@No_TipoVencimento").Value = Convert.DBNull

                End If

        End With

        Try

            ' If no row matches the key, zero rows are updated and no exception is raised.
            cmd.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub


    ''' <summary>
    ''' Deletes the row for the given key pair. Unlike the select methods, both keys are always
    ''' bound, so a zero key is sent as 0 and not as NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLiberacao As Integer) Implements ILogLiberacaoBicoDAL._excluir


        ' The factory only declares the two parameters; the values are assigned on the next lines.
        Dim cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, NoLiberacao)

        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        cmd.Parameters("@No_Liberacao").Value = NoLiberacao


        Try

            cmd.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try


    End Sub

    ''' <summary>
    ''' Reports whether a row exists by running a scalar query and treating any non-empty result as
    ''' True.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLiberacao As Integer) As Boolean Implements ILogLiberacaoBicoDAL._existe
        Dim sql As String
        sql = _existeSQLSelect(CdPessoaUsuaria, NoLiberacao)

        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        ' The scalar result is converted to String, so the check below depends only on whether
        ' text came back, not on the column's type.
        Dim reader As String

        ' Same rule as in _consultar: a zero key adds no parameter, so the text from
        ' _existeSQLSelect has to leave out that filter.
        If (CdPessoaUsuaria) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

            End With
        End If

        If (NoLiberacao) Then
            With cmd
                .Parameters.Add("@NoLiberacao", SqlDbType.Int)
                .Parameters("@NoLiberacao").Value = NoLiberacao

            End With
        End If

        Try

            reader = cmd.ExecuteScalar

            ' When no row is found ExecuteScalar returns Nothing, which becomes a Nothing string.
            ' In VB that equals String.Empty, so the method returns False.
            If Not (reader = String.Empty) Then Return True

            Return False

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try


    End Function


    ''' <summary>
    ''' Returns the single value produced by _consultarSQLSelectIdentificador as an Integer. It
    ''' takes no parameters.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ILogLiberacaoBicoDAL._consultarIdentificador
        Dim sql As String
        sql = _consultarSQLSelectIdentificador()

        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        Try

            ' An empty result (Nothing) converts to 0. A numeric result such as 42 is returned as
            ' 42.
            Return CType(cmd.ExecuteScalar, Integer)

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try


    End Function


    ''' <summary>
    ''' Returns the stored checksum for one key pair, using the same optional-parameter rule as the
    ''' other selects. A NULL checksum is returned as 0.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLiberacao As Integer) As Integer Implements ILogLiberacaoBicoDAL._obterNoCheckSum

        Dim sql As String = _obterNoCheckSumSQLSelect(CdPessoaUsuaria, NoLiberacao)

        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        If (CdPessoaUsuaria) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

            End With
        End If

        If (NoLiberacao) Then
            With cmd
                .Parameters.Add("@NoLiberacao", SqlDbType.Int)
                .Parameters("@NoLiberacao").Value = NoLiberacao

            End With
        End If

        Try

            ' The query runs once to test for DBNull. When the value is not DBNull it runs a
            ' second time, and that result is converted implicitly to Integer on return.
            If IsDBNull(cmd.ExecuteScalar) Then Return 0

            Return cmd.ExecuteScalar

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Recomputes the stored checksum for the row identified by the object's key pair. Only
    ''' CdPessoaUsuaria and NoLiberacao are read from the object.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef LogLiberacaoBicoBO As BriviLio.Valor.LogLiberacaoBicoBO) Implements ILogLiberacaoBicoDAL._atualizarCheckSumDeRegistroPAF

        Dim Cmd As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With LogLiberacaoBicoBO

            ' A zero key is sent as NULL, and SQL comparisons with NULL match no row, so in that
            ' case the update changes nothing.
            If (.CdPessoaUsuaria) Then

                Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria

            Else
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull

            End If

            If (.NoLiberacao) Then

                Cmd.Parameters("@No_Liberacao").Value = .NoLiberacao

            Else
                Cmd.Parameters("@No_Liberacao").Value = Convert.DBNull

            End If

        End With

        Try

            Cmd.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub


    ''' <summary>
    ''' Refreshes the table-level checksum with a command that has no parameters. The checksum text
    ''' comes from _selectUpDateCheckSumDeTabelaPAFSQL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ILogLiberacaoBicoDAL._atualizarCheckSumDeTabelaPAF

        Dim Cmd As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try

            Cmd.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the validation query yields 0. Any other value gives False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ILogLiberacaoBicoDAL._validarCheckSumDeTabelaPAF
        Dim sql As String = _selectValidarCheckSumDeTabelaPAFSQL()

        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        Dim retorno As Boolean = False

        Try

            ' The scalar is compared with 0 through late binding, so a result of 0 sets True and a
            ' result of 3 leaves False.
            If cmd.ExecuteScalar = 0 Then retorno = True

            Return retorno

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try


    End Function


    ''' <summary>
    ''' Validates the checksum of one row, using the object's key pair as in
    ''' _atualizarCheckSumDeRegistroPAF. It returns True only when the query yields 0.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef LogLiberacaoBicoBO As BriviLio.Valor.LogLiberacaoBicoBO) As Boolean Implements ILogLiberacaoBicoDAL._validarCheckSumDeRegistroPAF
        Dim sql As String = _selectValidarCheckSumDeRegistroPAFSQL()

        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        Dim retorno As Boolean

        With cmd

            ' These use the underscored names that _selectValidarCheckSumDeRegistroPAFSQL is
            ' expected to reference. The size argument has no effect on Int parameters.
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@No_Liberacao", SqlDbType.Int, 10, "No_Liberacao")

        End With

        With LogLiberacaoBicoBO

            If (.CdPessoaUsuaria) Then

                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria

            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull

            End If

            If (.NoLiberacao) Then

                cmd.Parameters("@No_Liberacao").Value = .NoLiberacao

            Else
                cmd.Parameters("@No_Liberacao").Value = Convert.DBNull

            End If

        End With

        Try

            ' retorno starts False by default, so any non-zero result returns False.
            If cmd.ExecuteScalar = 0 Then retorno = True

            Return retorno

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#Region "Comandos Privados"

    ''' <summary>
    ''' Builds the insert command with every column parameter declared and no values set. _incluir
    ''' must assign every one of them, because a parameter left without a value would make the
    ''' execution fail.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        Dim sql As String = _consultarSQLInsert()

        Dim cmd As New SqlClient.SqlCommand(sql, conexao)

            With cmd

                .Parameters.Add("@Cd_Bico", SqlDbType.Int, 10, "Cd_Bico")
                .Parameters.Add("@Cd_Caixa", SqlDbType.Int, 10, "Cd_Caixa")
                .Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
                .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
                ' For a variable-length type the size limits what is sent, so a vehicle code of 10
                ' characters goes to the server cut to 8.
                .Parameters.Add("@Cd_Veiculo", SqlDbType.VarChar, 8, "Cd_Veiculo")
                ' For fixed-length types such as Int, DateTime and Bit, the size argument is
                ' ignored. The last argument is only the source column name used by data adapters.
                .Parameters.Add("@Dt_Liberacao", SqlDbType.DateTime, 10, "Dt_Liberacao")
                .Parameters.Add("@Ic_BaixaAutomatica", SqlDbType.Bit, 6, "Ic_BaixaAutomatica")
                .Parameters.Add("@No_Liberacao", SqlDbType.Int, 10, "No_Liberacao")
                .Parameters.Add("@No_TipoHardware", SqlDbType.Int, 10, "No_TipoHardware")
                .Parameters.Add("@No_TipoPagamento", SqlDbType.Int, 10, "No_TipoPagamento")
                .Parameters.Add("@No_TipoVencimento", SqlDbType.Int, 10, "No_TipoVencimento")

        End With

        Return cmd

    End Function

    ''' <summary>
    ''' Builds the update command with the same parameter set as the insert. Adding a column means
    ''' changing both factories and both fill methods together.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        Dim sql As String = _consultarSQLUpdate()

        Dim cmd As New SqlClient.SqlCommand(sql, conexao)

            With cmd

                .Parameters.Add("@Cd_Bico", SqlDbType.Int, 10, "Cd_Bico")
                .Parameters.Add("@Cd_Caixa", SqlDbType.Int, 10, "Cd_Caixa")
                .Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
                .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
                .Parameters.Add("@Cd_Veiculo", SqlDbType.VarChar, 8, "Cd_Veiculo")
                .Parameters.Add("@Dt_Liberacao", SqlDbType.DateTime, 10, "Dt_Liberacao")
                .Parameters.Add("@Ic_BaixaAutomatica", SqlDbType.Bit, 6, "Ic_BaixaAutomatica")
                .Parameters.Add("@No_Liberacao", SqlDbType.Int, 10, "No_Liberacao")
                .Parameters.Add("@No_TipoHardware", SqlDbType.Int, 10, "No_TipoHardware")
                .Parameters.Add("@No_TipoPagamento", SqlDbType.Int, 10, "No_TipoPagamento")
                .Parameters.Add("@No_TipoVencimento", SqlDbType.Int, 10, "No_TipoVencimento")

        End With

        Return cmd

    End Function

    ''' <summary>
    ''' The two key arguments are not used here. Only the parameter declarations depend on this
    ''' method, and _excluir sets the values.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef NoLiberacao As Integer) As DbCommand

        Dim sql As String = _consultarSQLDelete()

        Dim cmd As New SqlClient.SqlCommand(sql, conexao)

        With cmd

                .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
                .Parameters.Add("@No_Liberacao", SqlDbType.Int, 10, "No_Liberacao")


        End With

        Return cmd

    End Function


    ''' <summary>
    ''' Declares only the two key parameters used by the row-checksum update.
    ''' _atualizarCheckSumDeRegistroPAF fills them in.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand

        Dim sql As String = _selectUpDateCheckSumDeRegistroPAFSQL()


        Dim cmd As New SqlClient.SqlCommand(sql, conexao)

        With cmd

            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@No_Liberacao", SqlDbType.Int, 10, "No_Liberacao")

        End With

        Return cmd

    End Function


    ''' <summary>
    ''' Returns the table-checksum update command as is, since its text needs no parameters.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand

        Dim sql As String = _selectUpDateCheckSumDeTabelaPAFSQL()

        Dim cmd As New SqlClient.SqlCommand(sql, conexao)

        Return cmd

    End Function
#End Region

End Class
