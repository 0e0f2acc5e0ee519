' Reads and writes the ConBan table on SQL Server on behalf of IConBanDAL callers. Each operation
' gets its SQL text from ConBanDALSQL, builds a SqlCommand on the connection held by BancoDeDados,
' binds values and runs it. A SqlException is rethrown as ExecuteSqlException, with the command
' and its parameters merged into the message by Conversor.ParaString.MergeSqlEParametro. The
' filter reads bind a parameter only for a non-default argument, so the SQL builder must emit the
' same placeholders for the same arguments. The insert, update and delete paths take a prepared
' command from a private factory and then fill it from a ConBanBO or from key values. The checksum
' methods stamp and then validate one record or the whole table, and a validation is true only
' when its query returns 0.
Imports BriviLio.Valor.Comum

''' <summary>
''' Every interface member is declared Private, so callers can reach this class only through an
''' IConBanDAL reference and never through a ConBanDALSqlServer variable.
''' </summary>
Public Class ConBanDALSqlServer
    Implements IConBanDAL

#Region "Métodos Públicos"

    ''' <summary>
    ''' Filtered read. 0 means "no filter" for the integer arguments and blank means "no filter" for
    ''' the strings. IcUtilizaChequeTroco uses -1 instead, so that 0 stays a real value to search
    ''' for. The open reader is handed to the caller, who owns it and must close it.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados,
                                Optional ByVal CdAgencia As Integer = 0,
                                Optional ByVal CdBanco As Integer = 0,
                                Optional ByVal CdClienteBanco As Integer = 0,
                                Optional ByVal CdConBan As Integer = 0,
                                Optional ByVal CdConta As Integer = 0,
                                Optional ByVal CdContaCMC7 As String = "",
                                Optional ByVal CdPessoaUsuaria As Integer = 0,
                                Optional ByVal NmCorrentista As String = "",
                                Optional ByVal NmGerente As String = "",
                                Optional ByVal IcUtilizaChequeTroco As Integer = -1) As Common.DbDataReader Implements IConBanDAL._consultar
        Dim sql As String
        Dim cmd As SqlClient.SqlCommand
        Dim dr As SqlClient.SqlDataReader
        Dim e As SqlClient.SqlException
        Dim ex As Exception

        ' The same ten arguments go to the SQL builder and to the parameter checks below. The text
        ' and the bound parameters therefore agree. If the builder wrote @CdBanco into the WHERE
        ' clause for CdBanco = 0, execution would fail because no value is bound for it.
        sql = ConBanDALSQL._consultarSQLSelect(CdAgencia, CdBanco, CdClienteBanco, CdConBan, CdConta, CdContaCMC7,
                                               CdPessoaUsuaria, NmCorrentista, NmGerente, IcUtilizaChequeTroco)

        ' BDados is passed ByRef but is never reassigned here. Its connection must already be
        ' open, because ExecuteReader throws on a closed connection.
        cmd = New SqlClient.SqlCommand(sql, BDados.Conexao)

        ' Example: CdAgencia = 15 and every other argument left at its default gives a command
        ' with @CdAgencia = 15 as its only parameter.
        If CdAgencia <> 0 Then
            With cmd
                .Parameters.Add("@CdAgencia", SqlDbType.Int)
                .Parameters("@CdAgencia").Value = CdAgencia
            End With
        End If

        If CdBanco <> 0 Then
            With cmd
                .Parameters.Add("@CdBanco", SqlDbType.Int)
                .Parameters("@CdBanco").Value = CdBanco
            End With
        End If

        If CdClienteBanco <> 0 Then
            With cmd
                .Parameters.Add("@CdClienteBanco", SqlDbType.Int)
                .Parameters("@CdClienteBanco").Value = CdClienteBanco
            End With
        End If

        If CdConBan <> 0 Then
            With cmd
                .Parameters.Add("@CdConBan", SqlDbType.Int)
                .Parameters("@CdConBan").Value = CdConBan
            End With
        End If

        If CdConta <> 0 Then
            With cmd
                .Parameters.Add("@CdConta", SqlDbType.Int)
                .Parameters("@CdConta").Value = CdConta
            End With
        End If

        ' Trim is used only for the test, so "  " counts as absent while "  12" is sent untrimmed.
        ' The argument must not be Nothing, because Trim is called on it directly.
        If CdContaCMC7.Trim <> "" Then
            With cmd
                ' The VarChar parameter has no explicit size, so SqlClient takes the size from the
                ' value actually sent.
                .Parameters.Add("@CdContaCMC7", SqlDbType.VarChar)
                .Parameters("@CdContaCMC7").Value = CdContaCMC7
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' This follows the same blank-means-absent rule as CdContaCMC7. Whether the SQL matches
        ' exactly or by pattern depends on the builder's text.
        If NmCorrentista.Trim <> "" Then
            With cmd
                .Parameters.Add("@NmCorrentista", SqlDbType.VarChar)
                .Parameters("@NmCorrentista").Value = NmCorrentista
            End With
        End If

        If NmGerente.Trim <> "" Then
            With cmd
                .Parameters.Add("@NmGerente", SqlDbType.VarChar)
                .Parameters("@NmGerente").Value = NmGerente
            End With
        End If

        ' The filter applies only when the caller passes something other than -1. Example:
        ' IcUtilizaChequeTroco = 0 adds @IcUtilizaChequeTroco = 0, while the default -1 adds
        ' nothing.
        If Not IcUtilizaChequeTroco = -1 Then
            With cmd
                .Parameters.Add("@IcUtilizaChequeTroco", SqlDbType.Int)
                .Parameters("@IcUtilizaChequeTroco").Value = IcUtilizaChequeTroco
            End With
        End If

        ' On success the reader is returned still open on BDados.Conexao, so this method cannot
        ' close or dispose it.
        Try
            dr = cmd.ExecuteReader
            Return dr
        Catch ex2 As SqlClient.SqlException
            e = ex2
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, e), e)
        Catch ex1 As Exception
            ex = ex1
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Single-record read by the four key columns, using the same non-zero binding rule as
    ''' _consultar. The ByRef arguments are only read, so the caller's variables come back
    ''' unchanged.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados,
                            ByRef CdAgencia As Integer,
                            ByRef CdBanco As Integer,
                            ByRef CdConta As Integer,
                            ByRef CdPessoaUsuaria As Integer) As Common.DbDataReader Implements IConBanDAL._obter
        Dim sql As String
        Dim cmd As SqlClient.SqlCommand
        Dim dr As SqlClient.SqlDataReader
        Dim e As SqlClient.SqlException
        Dim ex As Exception

        ' The builder gets the same four values that decide which parameters are bound below. An
        ' argument of 0 must lead to no placeholder in the text.
        sql = ConBanDALSQL._obterSQLSelect(CdAgencia, CdBanco, CdConta, CdPessoaUsuaria)

        cmd = New SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdAgencia <> 0 Then
            With cmd
                .Parameters.Add("@CdAgencia", SqlDbType.Int)
                .Parameters("@CdAgencia").Value = CdAgencia
            End With
        End If

        If CdBanco <> 0 Then
            With cmd
                .Parameters.Add("@CdBanco", SqlDbType.Int)
                .Parameters("@CdBanco").Value = CdBanco
            End With
        End If

        If CdConta <> 0 Then
            With cmd
                .Parameters.Add("@CdConta", SqlDbType.Int)
                .Parameters("@CdConta").Value = CdConta
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            dr = cmd.ExecuteReader
            Return dr
        Catch ex2 As SqlClient.SqlException
            e = ex2
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, e), e)
        Catch ex1 As Exception
            ex = ex1
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Insert. The command comes from _consultarComandoIncluir with all 18 parameters declared, and
    ''' each is filled here from ConBanBO. Every name used here must match a name declared in the
    ''' factory. A name that is not there makes the parameter-collection lookup throw before
    ''' anything runs.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados,
                         ByRef ConBanBO As ConBanBO) Implements IConBanDAL._incluir
        Dim cmd As Common.DbCommand
        Dim e As SqlClient.SqlException
        Dim ex As Exception

        cmd = _consultarComandoIncluir(BDados.Conexao)

        With cmd
            ' Inside this inner With, the leading-dot members refer to ConBanBO. That is why the
            ' command is addressed explicitly as cmd.Parameters.
            With ConBanBO
                ' For integer codes, 0 stands for "not set" and is stored as NULL. Example:
                ' CdAgencia = 0 writes NULL, not 0, so a real code of 0 cannot be inserted through
                ' this path.
                If .CdAgencia <> 0 Then
                    cmd.Parameters("@Cd_Agencia").Value = .CdAgencia
                Else
                    cmd.Parameters("@Cd_Agencia").Value = Convert.DBNull
                End If

                If .CdBanco <> 0 Then
                    cmd.Parameters("@Cd_Banco").Value = .CdBanco
                Else
                    cmd.Parameters("@Cd_Banco").Value = Convert.DBNull
                End If

                ' Here the only test is for DBNull.Value. Any other value, 0 included, is sent as
                ' it is, unlike the Cd_Agencia and Cd_Banco rule above.
                If Not IsDBNull(.CdClienteBanco) Then
                    cmd.Parameters("@Cd_ClienteBanco").Value = .CdClienteBanco
                Else
                    cmd.Parameters("@Cd_ClienteBanco").Value = Convert.DBNull
                End If

                If Not IsDBNull(.CdConBan) Then
                    cmd.Parameters("@Cd_ConBan").Value = .CdConBan
                Else
                    cmd.Parameters("@Cd_ConBan").Value = Convert.DBNull
                End If

                If .CdConta <> 0 Then
                    cmd.Parameters("@Cd_Conta").Value = .CdConta
                Else
                    cmd.Parameters("@Cd_Conta").Value = Convert.DBNull
                End If

                ' For strings only Nothing becomes NULL. An empty string is stored as an empty
                ' string.
                If .CdContaCMC7 IsNot Nothing Then
                    cmd.Parameters("@Cd_ContaCMC7").Value = .CdContaCMC7
                Else
                    cmd.Parameters("@Cd_ContaCMC7").Value = Convert.DBNull
                End If

                ' Cd_ContaGerencialAtivo follows the integer rule, so 0 is written as NULL.
                If .CdContaGerencialAtivo <> 0 Then
                    cmd.Parameters("@Cd_ContaGerencialAtivo").Value = .CdContaGerencialAtivo
                Else
                    cmd.Parameters("@Cd_ContaGerencialAtivo").Value = Convert.DBNull
                End If

                If .CdPessoaUsuaria <> 0 Then
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If

                If .CdTelefone IsNot Nothing Then
                    cmd.Parameters("@Cd_Telefone").Value = .CdTelefone
                Else
                    cmd.Parameters("@Cd_Telefone").Value = Convert.DBNull
                End If

                If .DvAgencia IsNot Nothing Then
                    cmd.Parameters("@Dv_Agencia").Value = .DvAgencia
                Else
                    cmd.Parameters("@Dv_Agencia").Value = Convert.DBNull
                End If

                If .DvConta IsNot Nothing Then
                    cmd.Parameters("@Dv_Conta").Value = .DvConta
                Else
                    cmd.Parameters("@Dv_Conta").Value = Convert.DBNull
                End If

                ' Flag and value fields use the DBNull test. A False flag or a 0 limit is
                ' therefore written as a value and not as NULL.
                If Not IsDBNull(.IcSincronizado) Then
                    cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If

                If .NmCorrentista IsNot Nothing Then
                    cmd.Parameters("@Nm_Correntista").Value = .NmCorrentista
                Else
                    cmd.Parameters("@Nm_Correntista").Value = Convert.DBNull
                End If

                If .NmGerente IsNot Nothing Then
                    cmd.Parameters("@Nm_Gerente").Value = .NmGerente
                Else
                    cmd.Parameters("@Nm_Gerente").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlLimiteChequeEsp) Then
                    cmd.Parameters("@Vl_LimiteChequeEsp").Value = .VlLimiteChequeEsp
                Else
                    cmd.Parameters("@Vl_LimiteChequeEsp").Value = Convert.DBNull
                End If

                If Not IsDBNull(.IcUtilizaChequeTroco) Then
                    cmd.Parameters("@Ic_UtilizaChequeTroco").Value = .IcUtilizaChequeTroco
                Else
                    cmd.Parameters("@Ic_UtilizaChequeTroco").Value = Convert.DBNull
                End If

                If .DsConvenioNoBanco IsNot Nothing Then
                    cmd.Parameters("@Ds_ConvenioNoBanco").Value = .DsConvenioNoBanco
                Else
                    cmd.Parameters("@Ds_ConvenioNoBanco").Value = Convert.DBNull
                End If

                If Not IsDBNull(.IcUtilizaExtratoArquivoOFX) Then
                    cmd.Parameters("@Ic_UtilizaExtratoArquivoOFX").Value = .IcUtilizaExtratoArquivoOFX
                Else
                    cmd.Parameters("@Ic_UtilizaExtratoArquivoOFX").Value = Convert.DBNull
                End If


            End With

            ' The affected-row count that ExecuteNonQuery returns is not checked. The only failure
            ' signal a caller gets is an exception.
            Try
                .ExecuteNonQuery()
            Catch ex2 As SqlClient.SqlException
                e = ex2
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, e), e)
            Catch ex1 As Exception
                ex = ex1
                Throw ex
            End Try
        End With
    End Sub
    ''' <summary>
    ''' Update. It uses the same value mapping as _incluir, field for field, on the command from
    ''' _consultarComandoAtualizar. Keys and data travel in the same parameter set, so that set must
    ''' stay in step with the text from _consultarSQLUpdate. When a field is added, both this method
    ''' and _incluir need the same new block.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados,
                         ByRef ConBanBO As ConBanBO) Implements IConBanDAL._alterar
        Dim cmd As Common.DbCommand
        Dim e As SqlClient.SqlException
        Dim ex As Exception

        ' The factory declares the same 18 parameter names that the blocks below fill.
        cmd = _consultarComandoAtualizar(BDados.Conexao)

        With cmd
            With ConBanBO
                ' An integer code of 0 is again sent as NULL. This applies to the key columns too,
                ' which the update SQL receives through these same parameters.
                If .CdAgencia <> 0 Then
                    cmd.Parameters("@Cd_Agencia").Value = .CdAgencia
                Else
                    cmd.Parameters("@Cd_Agencia").Value = Convert.DBNull
                End If

                If .CdBanco <> 0 Then
                    cmd.Parameters("@Cd_Banco").Value = .CdBanco
                Else
                    cmd.Parameters("@Cd_Banco").Value = Convert.DBNull
                End If

                If Not IsDBNull(.CdClienteBanco) Then
                    cmd.Parameters("@Cd_ClienteBanco").Value = .CdClienteBanco
                Else
                    cmd.Parameters("@Cd_ClienteBanco").Value = Convert.DBNull
                End If

                If Not IsDBNull(.CdConBan) Then
                    cmd.Parameters("@Cd_ConBan").Value = .CdConBan
                Else
                    cmd.Parameters("@Cd_ConBan").Value = Convert.DBNull
                End If

                If .CdConta <> 0 Then
                    cmd.Parameters("@Cd_Conta").Value = .CdConta
                Else
                    cmd.Parameters("@Cd_Conta").Value = Convert.DBNull
                End If

                ' Only Nothing maps to NULL, so an empty CdContaCMC7 replaces the stored value
                ' with an empty string.
                If .CdContaCMC7 IsNot Nothing Then
                    cmd.Parameters("@Cd_ContaCMC7").Value = .CdContaCMC7
                Else
                    cmd.Parameters("@Cd_ContaCMC7").Value = Convert.DBNull
                End If

                If .CdContaGerencialAtivo <> 0 Then
                    cmd.Parameters("@Cd_ContaGerencialAtivo").Value = .CdContaGerencialAtivo
                Else
                    cmd.Parameters("@Cd_ContaGerencialAtivo").Value = Convert.DBNull
                End If

                If .CdPessoaUsuaria <> 0 Then
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If

                If .CdTelefone IsNot Nothing Then
                    cmd.Parameters("@Cd_Telefone").Value = .CdTelefone
                Else
                    cmd.Parameters("@Cd_Telefone").Value = Convert.DBNull
                End If

                If .DvAgencia IsNot Nothing Then
                    cmd.Parameters("@Dv_Agencia").Value = .DvAgencia
                Else
                    cmd.Parameters("@Dv_Agencia").Value = Convert.DBNull
                End If

                If .DvConta IsNot Nothing Then
                    cmd.Parameters("@Dv_Conta").Value = .DvConta
                Else
                    cmd.Parameters("@Dv_Conta").Value = Convert.DBNull
                End If

                If Not IsDBNull(.IcSincronizado) Then
                    cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If

                If .NmCorrentista IsNot Nothing Then
                    cmd.Parameters("@Nm_Correntista").Value = .NmCorrentista
                Else
                    cmd.Parameters("@Nm_Correntista").Value = Convert.DBNull
                End If

                If .NmGerente IsNot Nothing Then
                    cmd.Parameters("@Nm_Gerente").Value = .NmGerente
                Else
                    cmd.Parameters("@Nm_Gerente").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlLimiteChequeEsp) Then
                    cmd.Parameters("@Vl_LimiteChequeEsp").Value = .VlLimiteChequeEsp
                Else
                    cmd.Parameters("@Vl_LimiteChequeEsp").Value = Convert.DBNull
                End If

                If Not IsDBNull(.IcUtilizaChequeTroco) Then
                    cmd.Parameters("@Ic_UtilizaChequeTroco").Value = .IcUtilizaChequeTroco
                Else
                    cmd.Parameters("@Ic_UtilizaChequeTroco").Value = Convert.DBNull
                End If

                If .DsConvenioNoBanco IsNot Nothing Then
                    cmd.Parameters("@Ds_ConvenioNoBanco").Value = .DsConvenioNoBanco
                Else
                    cmd.Parameters("@Ds_ConvenioNoBanco").Value = Convert.DBNull
                End If

                If Not IsDBNull(.IcUtilizaExtratoArquivoOFX) Then
                    cmd.Parameters("@Ic_UtilizaExtratoArquivoOFX").Value = .IcUtilizaExtratoArquivoOFX
                Else
                    cmd.Parameters("@Ic_UtilizaExtratoArquivoOFX").Value = Convert.DBNull
                End If

            End With

            ' The row count is discarded, so an update that matches no row completes with no
            ' exception.
            Try
                .ExecuteNonQuery()
            Catch ex2 As SqlClient.SqlException
                e = ex2
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, e), e)
            Catch ex1 As Exception
                ex = ex1
                Throw ex
            End Try

        End With
    End Sub
    ''' <summary>
    ''' Delete by the four key columns. Unlike the insert and update paths, the values are bound
    ''' directly with no 0-to-NULL mapping, so a 0 key is sent as 0.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados,
                         ByRef CdAgencia As Integer,
                         ByRef CdBanco As Integer,
                         ByRef CdConta As Integer,
                         ByRef CdPessoaUsuaria As Integer) Implements IConBanDAL._excluir
        Dim cmd As Common.DbCommand
        Dim e As SqlClient.SqlException
        Dim ex As Exception

        ' The factory returns the four parameters declared but with no values. They are filled
        ' just below.
        cmd = _consultarComandoExcluir(BDados.Conexao, CdAgencia, CdBanco, CdConta, CdPessoaUsuaria)

        With cmd
            .Parameters("@Cd_Agencia").Value = CdAgencia
            .Parameters("@Cd_Banco").Value = CdBanco
            .Parameters("@Cd_Conta").Value = CdConta
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

            ' As with the other writes, a delete that matches nothing is not reported.
            Try
                .ExecuteNonQuery()
            Catch ex2 As SqlClient.SqlException
                e = ex2
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, e), e)
            Catch ex1 As Exception
                ex = ex1
                Throw ex
            End Try
        End With
    End Sub
    ''' <summary>
    ''' Existence test. It uses the same conditional binding as _obter and reads the first column of
    ''' the first row as a string.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados,
                             ByRef CdAgencia As Integer, ByRef CdBanco As Integer, ByRef CdConta As Integer,
                             ByRef CdPessoaUsuaria As Integer) As Boolean Implements IConBanDAL._existe
        Dim sql As String
        Dim cmd As SqlClient.SqlCommand
        Dim resultado As String
        Dim e As SqlClient.SqlException
        Dim ex As Exception

        ' The SQL text and the parameters below are both derived from the same four arguments, so
        ' each 0 leaves that column unfiltered.
        sql = ConBanDALSQL._existeSQLSelect(CdAgencia, CdBanco, CdConta, CdPessoaUsuaria)

        cmd = New SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdAgencia <> 0 Then
            With cmd
                .Parameters.Add("@CdAgencia", SqlDbType.Int)
                .Parameters("@CdAgencia").Value = CdAgencia
            End With
        End If

        If CdBanco <> 0 Then
            With cmd
                .Parameters.Add("@CdBanco", SqlDbType.Int)
                .Parameters("@CdBanco").Value = CdBanco
            End With
        End If

        If CdConta <> 0 Then
            With cmd
                .Parameters.Add("@CdConta", SqlDbType.Int)
                .Parameters("@CdConta").Value = CdConta
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' When no row comes back, ExecuteScalar yields Nothing, and VB compares Nothing equal
            ' to String.Empty, so the result is False. Example: a first column holding 7 converts
            ' to "7" and the result is True. Any non-empty text, "0" included, also counts as
            ' existing.
            resultado = CType(cmd.ExecuteScalar, String)
            If resultado <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex2 As SqlClient.SqlException
            e = ex2
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, e), e)
        Catch ex1 As Exception
            ex = ex1
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Reads a single integer produced by _consultarSQLSelectIdentificador. It takes no parameters.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IConBanDAL._consultarIdentificador
        Dim sql As String
        Dim cmd As SqlClient.SqlCommand
        Dim e As SqlClient.SqlException
        Dim ex As Exception

        sql = ConBanDALSQL._consultarSQLSelectIdentificador()

        cmd = New SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            ' When the query returns no row, ExecuteScalar gives Nothing, and CType(Nothing,
            ' Integer) turns that into 0.
            Return CType(cmd.ExecuteScalar, Integer)
        Catch ex2 As SqlClient.SqlException
            e = ex2
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, e), e)
        Catch ex1 As Exception
            ex = ex1
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns the stored checksum number of one record, selected with the conditional binding used
    ''' by _obter.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdAgencia As Integer,
            ByRef CdBanco As Integer, ByRef CdConta As Integer,
            ByRef CdPessoaUsuaria As Integer) As Integer Implements IConBanDAL._obterNoCheckSum
        Dim sql As String
        Dim cmd As SqlClient.SqlCommand
        Dim e As SqlClient.SqlException
        Dim ex As Exception

        sql = ConBanDALSQL._obterNoCheckSumSQLSelect(CdAgencia, CdBanco, CdConta, CdPessoaUsuaria)

        cmd = New SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdAgencia <> 0 Then
            With cmd
                .Parameters.Add("@CdAgencia", SqlDbType.Int)
                .Parameters("@CdAgencia").Value = CdAgencia
            End With
        End If

        If CdBanco <> 0 Then
            With cmd
                .Parameters.Add("@CdBanco", SqlDbType.Int)
                .Parameters("@CdBanco").Value = CdBanco
            End With
        End If

        If CdConta <> 0 Then
            With cmd
                .Parameters.Add("@CdConta", SqlDbType.Int)
                .Parameters("@CdConta").Value = CdConta
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' A NULL column yields 0. So does a missing row, because ExecuteScalar then returns
            ' Nothing and that converts to 0. A caller cannot tell these cases from a stored 0.
            If IsDBNull(cmd.ExecuteScalar) Then
                Return 0
            Else
                Return CType(cmd.ExecuteScalar, Integer)

            End If
        Catch ex2 As SqlClient.SqlException
            e = ex2
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, e), e)
        Catch ex1 As Exception
            ex = ex1
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Stamps the checksum of one record, identified by the four key fields of ConBanBO. It is the
    ''' write counterpart of _validarCheckSumDeRegistroPAF, which reads the same four keys.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                                 ByRef ConBanBO As ConBanBO) Implements IConBanDAL._atualizarCheckSumDeRegistroPAF
        Dim cmd As Common.DbCommand
        Dim e As SqlClient.SqlException
        Dim ex As Exception

        ' The factory declares the four key parameters, and this method assigns their values.
        cmd = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With cmd
            With ConBanBO
                ' Here 0 becomes NULL, as in the insert path. A key of 0 therefore matches a row
                ' only if the SQL handles NULL.
                If .CdAgencia <> 0 Then
                    cmd.Parameters("@Cd_Agencia").Value = .CdAgencia
                Else
                    cmd.Parameters("@Cd_Agencia").Value = Convert.DBNull
                End If

                If .CdBanco <> 0 Then
                    cmd.Parameters("@Cd_Banco").Value = .CdBanco
                Else
                    cmd.Parameters("@Cd_Banco").Value = Convert.DBNull
                End If

                If .CdConta <> 0 Then
                    cmd.Parameters("@Cd_Conta").Value = .CdConta
                Else
                    cmd.Parameters("@Cd_Conta").Value = Convert.DBNull
                End If

                If .CdPessoaUsuaria <> 0 Then
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If
            End With

            Try
                .ExecuteNonQuery()
            Catch ex2 As SqlClient.SqlException
                e = ex2
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, e), e)
            Catch ex1 As Exception
                ex = ex1
                Throw ex
            End Try
        End With
    End Sub
    ''' <summary>
    ''' Stamps the checksum for the whole table. The command has no parameters, and its effect is
    ''' defined entirely by _selectUpDateCheckSumDeTabelaPAFSQL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IConBanDAL._atualizarCheckSumDeTabelaPAF
        Dim cmd As Common.DbCommand
        Dim e As SqlClient.SqlException
        Dim ex As Exception

        cmd = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        With cmd
            Try
                .ExecuteNonQuery()
            Catch ex2 As SqlClient.SqlException
                e = ex2
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, e), e)
            Catch ex1 As Exception
                ex = ex1
                Throw ex
            End Try

        End With
    End Sub
    ''' <summary>
    ''' Table-wide check. It is true only when the count of rows whose checksum differs is 0.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IConBanDAL._validarCheckSumDeTabelaPAF
        Dim sql As String
        Dim cmd As SqlClient.SqlCommand
        ' valido starts as False, so any count other than 0 returns False.
        Dim valido As Boolean = False
        Dim e As SqlClient.SqlException
        Dim ex As Exception

        sql = ConBanDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        cmd = New SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            'Retorna  todos os registros que possuem CheckSum divergente  
            If cmd.ExecuteScalar() = 0 Then
                'Retorna 0 somente quando os dados não sofreram alteração
                valido = True
            End If
            Return valido
        Catch ex2 As SqlClient.SqlException
            e = ex2
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, e), e)
        Catch ex1 As Exception
            ex = ex1
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Per-record check against the four key fields of ConBanBO. It is true only when the query
    ''' returns 0, which is the state expected after the record's checksum has been stamped with
    ''' _atualizarCheckSumDeRegistroPAF and before any later change.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                                    ByRef ConBanBO As ConBanBO) As Boolean Implements IConBanDAL._validarCheckSumDeRegistroPAF
        Dim sql As String
        Dim cmd As SqlClient.SqlCommand
        Dim valido As Boolean
        Dim e As SqlClient.SqlException
        Dim ex As Exception

        sql = ConBanDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        cmd = New SqlClient.SqlCommand(sql, BDados.Conexao)

        ' These parameters are declared inline instead of through a factory. The size argument has
        ' no effect on an Int parameter. The source-column name matters only to a data adapter,
        ' and here the values are set directly.
        cmd.Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
        cmd.Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
        cmd.Parameters.Add("@Cd_Conta", SqlDbType.Int, 10, "Cd_Conta")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        With ConBanBO
            ' The same 0-to-NULL key mapping as the checksum stamp is used, so validation and
            ' stamping address the same record for the same ConBanBO.
            If .CdAgencia <> 0 Then
                cmd.Parameters("@Cd_Agencia").Value = .CdAgencia
            Else
                cmd.Parameters("@Cd_Agencia").Value = Convert.DBNull
            End If

            If .CdBanco <> 0 Then
                cmd.Parameters("@Cd_Banco").Value = .CdBanco
            Else
                cmd.Parameters("@Cd_Banco").Value = Convert.DBNull
            End If

            If .CdConta <> 0 Then
                cmd.Parameters("@Cd_Conta").Value = .CdConta
            Else
                cmd.Parameters("@Cd_Conta").Value = Convert.DBNull
            End If

            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
        End With

        Try
            'retorna zero caso o registro não sofreu modificações. O Processamento 
            'em geral é feito para comparar o CheckSum antes e depois de uma alteração.
            'Qualquer alteração que acontecer com o registro alterará o CheckSum
            If cmd.ExecuteScalar = 0 Then
                valido = True
            End If
            Return valido
        Catch ex2 As SqlClient.SqlException
            e = ex2
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, e), e)
        Catch ex1 As Exception
            ex = ex1
            Throw ex
        End Try
    End Function
    Private Function _AtualizaSaldoConBan(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdBanco As Integer,
                                            CdAgencia As Integer, CdConta As Integer, DtBaseAtualizacaoSaldo As Date) As Integer Implements IConBanDAL._AtualizaSaldoConBan

        Dim retorno As Integer
        Dim cmd As New SqlClient.SqlCommand("pConBan_AtualizaSaldo", BDados.Conexao)
        Dim e As SqlClient.SqlException
        Dim ex As Exception

        ' With CommandType.StoredProcedure, the command text is the procedure name, and parameters
        ' are matched to the procedure by name.
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int).Direction = ParameterDirection.Input
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        ' Bank and branch are typed SmallInt, so a code above 32767 cannot be converted and fails
        ' when the command runs. Account and user are Int.
        cmd.Parameters.Add("@Cd_Banco", SqlDbType.SmallInt).Direction = ParameterDirection.Input
        cmd.Parameters("@Cd_Banco").Value = CdBanco
        cmd.Parameters.Add("@Cd_Agencia", SqlDbType.SmallInt).Direction = ParameterDirection.Input
        cmd.Parameters("@Cd_Agencia").Value = CdAgencia
        cmd.Parameters.Add("@Cd_Conta", SqlDbType.Int).Direction = ParameterDirection.Input
        cmd.Parameters("@Cd_Conta").Value = CdConta
        ' A Date parameter carries only the calendar day, so any time part of
        ' DtBaseAtualizacaoSaldo is not sent.
        cmd.Parameters.Add("@Dt_BaseAtualizacaoSaldo", SqlDbType.Date).Direction = ParameterDirection.Input
        cmd.Parameters("@Dt_BaseAtualizacaoSaldo").Value = DtBaseAtualizacaoSaldo
        cmd.Parameters.Add("@No_Retorno", SqlDbType.Int).Direction = ParameterDirection.Output
        ' @Ds_Erro holds up to 300 characters of error text from the procedure, and any longer
        ' text is cut to that size.
        cmd.Parameters.Add("@Ds_Erro", SqlDbType.VarChar, 300).Direction = ParameterDirection.Output

        Try
            ' ExecuteScalar runs the procedure. The output parameters can be read once it returns.
            cmd.ExecuteScalar()
            ' Any positive @No_Retorno is treated as failure. Example: @No_Retorno = 2 with
            ' @Ds_Erro = "x" throws an Exception whose message is "x". That exception passes
            ' through the general Catch below, so it reaches the caller as a plain Exception and
            ' not as ExecuteSqlException.
            If cmd.Parameters("@No_Retorno").Value > 0 Then
                Throw New Exception(cmd.Parameters("@Ds_Erro").Value.ToString())
            End If
        Catch ex2 As SqlClient.SqlException
            e = ex2
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, e), e)
        Catch ex1 As Exception
            ex = ex1
            Throw ex
        End Try

        Return retorno
    End Function
#End Region

#Region "Métodos Private"
    'Metodos Privados -------------------------------------------------------
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        ' Builds the insert command with all 18 columns declared but no values set. _incluir must
        ' fill every one of them, and the names here must match the placeholders in
        ' _consultarSQLInsert.
        Dim sql As String
        Dim cmd As SqlClient.SqlCommand
        Dim pCd_Agencia As SqlClient.SqlParameter
        Dim pCd_Banco As SqlClient.SqlParameter
        Dim pCd_ClienteBanco As SqlClient.SqlParameter
        Dim pCd_ConBan As SqlClient.SqlParameter
        Dim pCd_Conta As SqlClient.SqlParameter
        Dim pCd_ContaCMC7 As SqlClient.SqlParameter
        Dim pCd_ContaGerencialAtivo As SqlClient.SqlParameter
        Dim pCd_PessoaUsuaria As SqlClient.SqlParameter
        Dim pCd_Telefone As SqlClient.SqlParameter
        Dim pDv_Agencia As SqlClient.SqlParameter
        Dim pDv_Conta As SqlClient.SqlParameter
        Dim pIc_Sincronizado As SqlClient.SqlParameter
        Dim pNm_Correntista As SqlClient.SqlParameter
        Dim pNm_Gerente As SqlClient.SqlParameter
        Dim pVl_LimiteChequeEsp As SqlClient.SqlParameter
        Dim pIc_UtilizaChequeTroco As SqlClient.SqlParameter
        Dim pDs_ConvenioNoBanco As SqlClient.SqlParameter
        Dim pIc_UtilizaExtratoArquivoOFX As SqlClient.SqlParameter

        sql = ConBanDALSQL._consultarSQLInsert()

        ' The connection is cast to SqlConnection, so passing any other DbConnection throws
        ' InvalidCastException.
        cmd = New SqlClient.SqlCommand(sql, CType(conexao, SqlClient.SqlConnection))

        pCd_Agencia = cmd.Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
        pCd_Banco = cmd.Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
        pCd_ClienteBanco = cmd.Parameters.Add("@Cd_ClienteBanco", SqlDbType.Int, 10, "Cd_ClienteBanco")
        pCd_ConBan = cmd.Parameters.Add("@Cd_ConBan", SqlDbType.Int, 10, "Cd_ConBan")
        pCd_Conta = cmd.Parameters.Add("@Cd_Conta", SqlDbType.Int, 10, "Cd_Conta")
        ' For VarChar parameters, the size caps what is sent. Example: a 45-character value bound
        ' to @Nm_Correntista (size 40) reaches the server as its first 40 characters, and a
        ' two-character DvAgencia is cut to one.
        pCd_ContaCMC7 = cmd.Parameters.Add("@Cd_ContaCMC7", SqlDbType.VarChar, 10, "Cd_ContaCMC7")
        pCd_ContaGerencialAtivo = cmd.Parameters.Add("@Cd_ContaGerencialAtivo", SqlDbType.Int, 10, "Cd_ContaGerencialAtivo")
        pCd_PessoaUsuaria = cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        pCd_Telefone = cmd.Parameters.Add("@Cd_Telefone", SqlDbType.VarChar, 59, "Cd_Telefone")
        pDv_Agencia = cmd.Parameters.Add("@Dv_Agencia", SqlDbType.VarChar, 1, "Dv_Agencia")
        pDv_Conta = cmd.Parameters.Add("@Dv_Conta", SqlDbType.VarChar, 2, "Dv_Conta")
        ' The size given for Bit, Int and Decimal parameters is not a length limit. These types
        ' have a fixed size, so the number passed here changes nothing.
        pIc_Sincronizado = cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        pNm_Correntista = cmd.Parameters.Add("@Nm_Correntista", SqlDbType.VarChar, 40, "Nm_Correntista")
        pNm_Gerente = cmd.Parameters.Add("@Nm_Gerente", SqlDbType.VarChar, 20, "Nm_Gerente")
        ' Only the type and a size are given here, with no precision or scale. The decimal value
        ' is sent as SqlClient infers it from the assigned value.
        pVl_LimiteChequeEsp = cmd.Parameters.Add("@Vl_LimiteChequeEsp", SqlDbType.Decimal, 15, "Vl_LimiteChequeEsp")
        pIc_UtilizaChequeTroco = cmd.Parameters.Add("@Ic_UtilizaChequeTroco", SqlDbType.Int, 10, "Ic_UtilizaChequeTroco")
        pDs_ConvenioNoBanco = cmd.Parameters.Add("@Ds_ConvenioNoBanco", SqlDbType.VarChar, 20, "Ds_ConvenioNoBanco")
        pIc_UtilizaExtratoArquivoOFX = cmd.Parameters.Add("@Ic_UtilizaExtratoArquivoOFX", SqlDbType.Bit, 6, "Ic_UtilizaExtratoArquivoOFX")

        Return cmd
    End Function
    ''' <summary>
    ''' Builds the update command with the same 18 parameter names, types and sizes as the insert
    ''' command. _alterar fills it exactly as _incluir fills the insert, so a change to one list
    ''' must be made in the other as well.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String
        Dim cmd As SqlClient.SqlCommand
        Dim pCd_Agencia As SqlClient.SqlParameter
        Dim pCd_Banco As SqlClient.SqlParameter
        Dim pCd_ClienteBanco As SqlClient.SqlParameter
        Dim pCd_ConBan As SqlClient.SqlParameter
        Dim pCd_Conta As SqlClient.SqlParameter
        Dim pCd_ContaCMC7 As SqlClient.SqlParameter
        Dim pCd_ContaGerencialAtivo As SqlClient.SqlParameter
        Dim pCd_PessoaUsuaria As SqlClient.SqlParameter
        Dim pCd_Telefone As SqlClient.SqlParameter
        Dim pDv_Agencia As SqlClient.SqlParameter
        Dim pDv_Conta As SqlClient.SqlParameter
        Dim pIc_Sincronizado As SqlClient.SqlParameter
        Dim pNm_Correntista As SqlClient.SqlParameter
        Dim pNm_Gerente As SqlClient.SqlParameter
        Dim pVl_LimiteChequeEsp As SqlClient.SqlParameter
        Dim pIc_UtilizaChequeTroco As SqlClient.SqlParameter
        Dim pDs_ConvenioNoBanco As SqlClient.SqlParameter
        Dim pIc_UtilizaExtratoArquivoOFX As SqlClient.SqlParameter

        sql = ConBanDALSQL._consultarSQLUpdate()

        ' The same SqlConnection cast rule applies as for the insert command.
        cmd = New SqlClient.SqlCommand(sql, CType(conexao, SqlClient.SqlConnection))

        pCd_Agencia = cmd.Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
        pCd_Banco = cmd.Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
        pCd_ClienteBanco = cmd.Parameters.Add("@Cd_ClienteBanco", SqlDbType.Int, 10, "Cd_ClienteBanco")
        pCd_ConBan = cmd.Parameters.Add("@Cd_ConBan", SqlDbType.Int, 10, "Cd_ConBan")
        pCd_Conta = cmd.Parameters.Add("@Cd_Conta", SqlDbType.Int, 10, "Cd_Conta")
        ' The truncation sizes here match the insert command, so an insert and an update store the
        ' same cut-down text for the same ConBanBO.
        pCd_ContaCMC7 = cmd.Parameters.Add("@Cd_ContaCMC7", SqlDbType.VarChar, 10, "Cd_ContaCMC7")
        pCd_ContaGerencialAtivo = cmd.Parameters.Add("@Cd_ContaGerencialAtivo", SqlDbType.Int, 10, "Cd_ContaGerencialAtivo")
        pCd_PessoaUsuaria = cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        pCd_Telefone = cmd.Parameters.Add("@Cd_Telefone", SqlDbType.VarChar, 59, "Cd_Telefone")
        pDv_Agencia = cmd.Parameters.Add("@Dv_Agencia", SqlDbType.VarChar, 1, "Dv_Agencia")
        pDv_Conta = cmd.Parameters.Add("@Dv_Conta", SqlDbType.VarChar, 2, "Dv_Conta")
        pIc_Sincronizado = cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        pNm_Correntista = cmd.Parameters.Add("@Nm_Correntista", SqlDbType.VarChar, 40, "Nm_Correntista")
        pNm_Gerente = cmd.Parameters.Add("@Nm_Gerente", SqlDbType.VarChar, 20, "Nm_Gerente")
        pVl_LimiteChequeEsp = cmd.Parameters.Add("@Vl_LimiteChequeEsp", SqlDbType.Decimal, 15, "Vl_LimiteChequeEsp")
        pIc_UtilizaChequeTroco = cmd.Parameters.Add("@Ic_UtilizaChequeTroco", SqlDbType.Int, 10, "Ic_UtilizaChequeTroco")
        pDs_ConvenioNoBanco = cmd.Parameters.Add("@Ds_ConvenioNoBanco", SqlDbType.VarChar, 20, "Ds_ConvenioNoBanco")
        pIc_UtilizaExtratoArquivoOFX = cmd.Parameters.Add("@Ic_UtilizaExtratoArquivoOFX", SqlDbType.Bit, 6, "Ic_UtilizaExtratoArquivoOFX")

        Return cmd
    End Function
    ''' <summary>
    ''' Builds the delete command with only the four key parameters. Their values are set by
    ''' _excluir after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection,
                                              ByRef CdAgencia As Integer, ByRef CdBanco As Integer, ByRef CdConta As Integer,
                                              ByRef CdPessoaUsuaria As Integer) As Common.DbCommand
        Dim sql As String
        Dim cmd As SqlClient.SqlCommand
        Dim pCd_Agencia As SqlClient.SqlParameter
        Dim pCd_Banco As SqlClient.SqlParameter
        Dim pCd_Conta As SqlClient.SqlParameter
        Dim pCd_PessoaUsuaria As SqlClient.SqlParameter

        sql = ConBanDALSQL._consultarSQLDelete()

        cmd = New SqlClient.SqlCommand(sql, CType(conexao, SqlClient.SqlConnection))

        ' The parameter names must match the placeholders in the text from _consultarSQLDelete and
        ' the names _excluir assigns.
        pCd_Agencia = cmd.Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
        pCd_Banco = cmd.Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
        pCd_Conta = cmd.Parameters.Add("@Cd_Conta", SqlDbType.Int, 10, "Cd_Conta")
        pCd_PessoaUsuaria = cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        Return cmd
    End Function
    ''' <summary>
    ''' Builds the per-record checksum stamp command with the four key parameters, left empty for
    ''' _atualizarCheckSumDeRegistroPAF to fill.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String
        Dim cmd As SqlClient.SqlCommand
        Dim pCd_Agencia As SqlClient.SqlParameter
        Dim pCd_Banco As SqlClient.SqlParameter
        Dim pCd_Conta As SqlClient.SqlParameter
        Dim pCd_PessoaUsuaria As SqlClient.SqlParameter

        sql = ConBanDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        cmd = New SqlClient.SqlCommand(sql, CType(conexao, SqlClient.SqlConnection))

        pCd_Agencia = cmd.Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
        pCd_Banco = cmd.Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
        pCd_Conta = cmd.Parameters.Add("@Cd_Conta", SqlDbType.Int, 10, "Cd_Conta")
        pCd_PessoaUsuaria = cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        Return cmd
    End Function
    ''' <summary>
    ''' Builds the table-wide checksum stamp command. The SQL takes no parameters, so the command is
    ''' returned ready to execute.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String
        Dim cmd As SqlClient.SqlCommand

        sql = ConBanDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        cmd = New SqlClient.SqlCommand(sql, CType(conexao, SqlClient.SqlConnection))

        Return cmd
    End Function

#End Region


End Class
