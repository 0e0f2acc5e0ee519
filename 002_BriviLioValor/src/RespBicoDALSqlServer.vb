' Reads and writes RespBico rows in SQL Server through IRespBicoDAL, identifying each row by
' CdBico, CdCaixa, CdPessoaUsuaria and DtRespBico. Query methods pass their key arguments to a
' RespBicoDALSQL builder and then bind the same values as parameters, treating zero and the
' default Date as "not supplied". Write methods take a command with its parameters already
' declared from a private factory, then fill the values from a RespBicoBO. Every command runs on
' BDados.Conexao, which must already be open, and each SqlException is rethrown as
' ExecuteSqlException. The checksum methods recompute or validate per-row and per-table checksums,
' and validation reports intact only when the query returns 0.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' The class holds no fields; each method works only on the BancoDeDados it is given and on its
''' arguments, so calls share no state apart from the connection.
''' </summary>
Public Class RespBicoDALSqlServer : Implements IRespBicoDAL

    ''' <summary>
    ''' Optional filters default to 0 and to the empty Date, so any subset of the four keys can be
    ''' passed. The result is a live DbDataReader on the caller's connection, and the caller must
    ''' close it.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdBico As Byte = 0, _
                                Optional ByVal CdCaixa As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal DtRespBico As Date = #12:00:00 AM#) As Common.DbDataReader _
    Implements IRespBicoDAL._consultar

        ' The builder gets the same four values so it can decide which filters to write. Each
        ' parameter bound below must match a placeholder the builder emits for that same value.
        ' For example, with CdBico = 3 and the rest left at their defaults, only @CdBico is bound.
        Dim sql As String = RespBicoDALSQL._consultarSQLSelect(CdBico, CdCaixa, CdPessoaUsuaria, DtRespBico)
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        ' CdBico is a Byte but is bound as SqlDbType.Int, so the values 1 to 255 reach the query
        ' and 0 means no bico filter.
        If CdBico <> 0 Then
            With cmd
                .Parameters.Add("@CdBico", SqlDbType.Int)
                .Parameters("@CdBico").Value = CdBico
            End With
        End If

        If CdCaixa <> 0 Then
            With cmd
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' #12:00:00 AM# is the Date that an unassigned Date variable holds (1 January 0001,
        ' midnight). It marks "no date filter", so a real date of exactly that value can never be
        ' filtered on.
        If DtRespBico <> #12:00:00 AM# Then
            With cmd
                .Parameters.Add("@DtRespBico", SqlDbType.DateTime)
                .Parameters("@DtRespBico").Value = DtRespBico
            End With
        End If

        ' ExecuteReader needs an open connection. A SqlException is wrapped together with the
        ' command through MergeSqlEParametro, and the original error is passed along.
        Try
            Return cmd.ExecuteReader
        Catch sqlErr As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, sqlErr), sqlErr)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Binds parameters by the same rules as _consultar, but uses the _obterSQLSelect text. The
    ''' keys are declared ByRef, yet nothing here assigns to them.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdBico As Byte, ByRef CdCaixa As Int32, ByRef CdPessoaUsuaria As Int32, ByRef DtRespBico As Date) As Common.DbDataReader Implements IRespBicoDAL._obter

        Dim sql As String = RespBicoDALSQL._obterSQLSelect(CdBico, CdCaixa, CdPessoaUsuaria, DtRespBico)
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        If CdBico <> 0 Then
            With cmd
                .Parameters.Add("@CdBico", SqlDbType.Int)
                .Parameters("@CdBico").Value = CdBico
            End With
        End If

        If CdCaixa <> 0 Then
            With cmd
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DtRespBico <> #12:00:00 AM# Then
            With cmd
                .Parameters.Add("@DtRespBico", SqlDbType.DateTime)
                .Parameters("@DtRespBico").Value = DtRespBico
            End With
        End If

        Try
            Return cmd.ExecuteReader
        Catch sqlErr As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, sqlErr), sqlErr)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Inserts one row from the business object. Key fields equal to 0, or to the default Date, are
    ''' written as NULL rather than as those values.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef RespBicoBO As RespBicoBO) Implements IRespBicoDAL._incluir


        ' The factory has already declared all ten parameters with their types, so only values are
        ' set here. The names used below must match the ones in _consultarComandoIncluir exactly,
        ' or the lookup fails.
        Dim cmd As Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With RespBicoBO
            ' A zero code means "absent". Passing CdBico = 0 therefore sends NULL to @Cd_Bico, not
            ' 0.
            If .CdBico <> 0 Then
                cmd.Parameters("@Cd_Bico").Value = .CdBico
            Else
                cmd.Parameters("@Cd_Bico").Value = System.Convert.DBNull
            End If
            If .CdCaixa <> 0 Then
                cmd.Parameters("@Cd_Caixa").Value = .CdCaixa
            Else
                cmd.Parameters("@Cd_Caixa").Value = System.Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            If .DtRespBico <> #12:00:00 AM# Then
                cmd.Parameters("@Dt_RespBico").Value = .DtRespBico
            Else
                cmd.Parameters("@Dt_RespBico").Value = System.Convert.DBNull
            End If
            ' Only a DBNull.Value in the property becomes NULL. Any other value, including 0 or
            ' False, is sent as it is.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoEncerranteEletronicoAbertura) Then
                cmd.Parameters("@No_EncerranteEletronicoAbertura").Value = .NoEncerranteEletronicoAbertura
            Else
                cmd.Parameters("@No_EncerranteEletronicoAbertura").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoEncerranteEletronicoFechamento) Then
                cmd.Parameters("@No_EncerranteEletronicoFechamento").Value = .NoEncerranteEletronicoFechamento
            Else
                cmd.Parameters("@No_EncerranteEletronicoFechamento").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoEncerranteMecanicoAbertura) Then
                cmd.Parameters("@No_EncerranteMecanicoAbertura").Value = .NoEncerranteMecanicoAbertura
            Else
                cmd.Parameters("@No_EncerranteMecanicoAbertura").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoEncerranteMecanicoFechamento) Then
                cmd.Parameters("@No_EncerranteMecanicoFechamento").Value = .NoEncerranteMecanicoFechamento
            Else
                cmd.Parameters("@No_EncerranteMecanicoFechamento").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.QtVenda) Then
                cmd.Parameters("@Qt_Venda").Value = .QtVenda
            Else
                cmd.Parameters("@Qt_Venda").Value = System.Convert.DBNull
            End If
        End With

        Try
            ' The affected-row count is discarded, so nothing here confirms that a row was
            ' inserted.
            cmd.ExecuteNonQuery()
        Catch sqlErr As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, sqlErr), sqlErr)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Applies the same field-to-parameter rules as _incluir, but to the update command. A change
    ''' to one of these mappings usually needs the same change in _incluir.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef RespBicoBO As RespBicoBO) Implements IRespBicoDAL._alterar


        ' The update command declares the same ten parameters as the insert command, so both
        ' blocks set identical names.
        Dim cmd As Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With RespBicoBO
            If .CdBico <> 0 Then
                cmd.Parameters("@Cd_Bico").Value = .CdBico
            Else
                cmd.Parameters("@Cd_Bico").Value = System.Convert.DBNull
            End If
            If .CdCaixa <> 0 Then
                cmd.Parameters("@Cd_Caixa").Value = .CdCaixa
            Else
                cmd.Parameters("@Cd_Caixa").Value = System.Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            If .DtRespBico <> #12:00:00 AM# Then
                cmd.Parameters("@Dt_RespBico").Value = .DtRespBico
            Else
                cmd.Parameters("@Dt_RespBico").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoEncerranteEletronicoAbertura) Then
                cmd.Parameters("@No_EncerranteEletronicoAbertura").Value = .NoEncerranteEletronicoAbertura
            Else
                cmd.Parameters("@No_EncerranteEletronicoAbertura").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoEncerranteEletronicoFechamento) Then
                cmd.Parameters("@No_EncerranteEletronicoFechamento").Value = .NoEncerranteEletronicoFechamento
            Else
                cmd.Parameters("@No_EncerranteEletronicoFechamento").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoEncerranteMecanicoAbertura) Then
                cmd.Parameters("@No_EncerranteMecanicoAbertura").Value = .NoEncerranteMecanicoAbertura
            Else
                cmd.Parameters("@No_EncerranteMecanicoAbertura").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoEncerranteMecanicoFechamento) Then
                cmd.Parameters("@No_EncerranteMecanicoFechamento").Value = .NoEncerranteMecanicoFechamento
            Else
                cmd.Parameters("@No_EncerranteMecanicoFechamento").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.QtVenda) Then
                cmd.Parameters("@Qt_Venda").Value = .QtVenda
            Else
                cmd.Parameters("@Qt_Venda").Value = System.Convert.DBNull
            End If
        End With

        Try
            ' The row count is ignored, so an update that matches no row raises nothing here.
            cmd.ExecuteNonQuery()
        Catch sqlErr As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, sqlErr), sqlErr)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Deletes by the four keys. Unlike the other writers, it binds the values directly without the
    ''' zero-to-NULL step, so a key of 0 is sent as 0.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdBico As Byte, ByRef CdCaixa As Int32, ByRef CdPessoaUsuaria As Int32, ByRef DtRespBico As Date) Implements IRespBicoDAL._excluir


        ' The key arguments are passed to the factory, but their values are set on the parameters
        ' below.
        Dim cmd As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdBico, CdCaixa, CdPessoaUsuaria, DtRespBico)
        With cmd
            .Parameters("@Cd_Bico").Value = CdBico
            .Parameters("@Cd_Caixa").Value = CdCaixa
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@Dt_RespBico").Value = DtRespBico
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch sqlErr As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, sqlErr), sqlErr)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Reports whether a row matches the given filters, binding parameters by the same zero and
    ''' default-Date rules as _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdBico As Byte, ByRef CdCaixa As Int32, ByRef CdPessoaUsuaria As Int32, ByRef DtRespBico As Date) As Boolean Implements IRespBicoDAL._existe


        Dim sql As String = RespBicoDALSQL._existeSQLSelect(CdBico, CdCaixa, CdPessoaUsuaria, DtRespBico)
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        If CdBico <> 0 Then
            With cmd
                .Parameters.Add("@CdBico", SqlDbType.Int)
                .Parameters("@CdBico").Value = CdBico
            End With
        End If
        If CdCaixa <> 0 Then
            With cmd
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If DtRespBico <> #12:00:00 AM# Then
            With cmd
                .Parameters.Add("@DtRespBico", SqlDbType.DateTime)
                .Parameters("@DtRespBico").Value = DtRespBico
            End With
        End If

        Dim rets As String
        Try
            ' ExecuteScalar returns the first column of the first row, or Nothing when no row
            ' matches. The result is converted implicitly to String.
            rets = cmd.ExecuteScalar
            ' VB string comparison treats Nothing as equal to String.Empty. So no matching row, or
            ' an empty-string first column, returns False, and any non-empty value returns True.
            If rets <> String.Empty Then
                Return True
            End If
            Return False
        Catch sqlErr As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, sqlErr), sqlErr)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the builder's scalar converted implicitly to Integer. A query that returns no row
    ''' gives Nothing, which VB converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IRespBicoDAL._consultarIdentificador

        Dim sql As String = RespBicoDALSQL._consultarSQLSelectIdentificador()
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        Try
            Return cmd.ExecuteScalar
        Catch sqlErr As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, sqlErr), sqlErr)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Fetches the stored checksum for the row the filters select. It returns 0 when the column is
    ''' NULL.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdBico As Byte, ByRef CdCaixa As Int32, ByRef CdPessoaUsuaria As Int32, ByRef DtRespBico As Date) As Integer Implements IRespBicoDAL._obterNoCheckSum

        Dim sql As String = RespBicoDALSQL._obterNoCheckSumSQLSelect(CdBico, CdCaixa, CdPessoaUsuaria, DtRespBico)
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        If CdBico <> 0 Then
            With cmd
                .Parameters.Add("@CdBico", SqlDbType.Int)
                .Parameters("@CdBico").Value = CdBico
            End With
        End If

        If CdCaixa <> 0 Then
            With cmd
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DtRespBico <> #12:00:00 AM# Then
            With cmd
                .Parameters.Add("@DtRespBico", SqlDbType.DateTime)
                .Parameters("@DtRespBico").Value = DtRespBico
            End With
        End If

        Try
            ' The scalar query runs once to test for DBNull and runs again to return the value.
            ' The two runs see the same data only if nothing changes between them.
            If IsDBNull(cmd.ExecuteScalar) Then
                Return 0
            Else
                Return cmd.ExecuteScalar
            End If
        Catch sqlErr As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, sqlErr), sqlErr)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Recomputes the stored checksum for one row. Only the four key values are bound, and zero
    ''' keys and the default Date become NULL by the same rule as in _incluir.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RespBicoBO As RespBicoBO) Implements IRespBicoDAL._atualizarCheckSumDeRegistroPAF

        ' The command text comes from _selectUpDateCheckSumDeRegistroPAFSQL, with the four key
        ' parameters already declared by the factory.
        Dim cmd As Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With RespBicoBO
            If .CdBico <> 0 Then
                cmd.Parameters("@Cd_Bico").Value = .CdBico
            Else
                cmd.Parameters("@Cd_Bico").Value = System.Convert.DBNull
            End If
            If .CdCaixa <> 0 Then
                cmd.Parameters("@Cd_Caixa").Value = .CdCaixa
            Else
                cmd.Parameters("@Cd_Caixa").Value = System.Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            If .DtRespBico <> #12:00:00 AM# Then
                cmd.Parameters("@Dt_RespBico").Value = .DtRespBico
            Else
                cmd.Parameters("@Dt_RespBico").Value = System.Convert.DBNull
            End If
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch sqlErr As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, sqlErr), sqlErr)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Recomputes the table-level checksum. The command takes no parameters, so it acts on the
    ''' table as a whole.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IRespBicoDAL._atualizarCheckSumDeTabelaPAF


        Dim cmd As Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch sqlErr As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, sqlErr), sqlErr)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the validation query's scalar equals 0. For example, 0 gives True and
    ''' 2 gives False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IRespBicoDAL._validarCheckSumDeTabelaPAF


        Dim sql As String = RespBicoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        ' Typed as IDbCommand; the late-bound comparison below converts the scalar to a number
        ' before comparing it with 0.
        Dim cmd As IDbCommand = New SqlCommand(sql, BDados.Conexao)

        ' Stays False unless the scalar is 0, so any nonzero result reports the table as not
        ' intact.
        Dim tabelaIntegro As Boolean = False
        Try
            If cmd.ExecuteScalar = 0 Then
                tabelaIntegro = True
            End If
            Return tabelaIntegro
        Catch sqlErr As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, sqlErr), sqlErr)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Checks one row's checksum. The four key parameters are declared inline here, with the same
    ''' names, types and sizes as in _obterComandoCheckSumDeRegistroPAF.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RespBicoBO As RespBicoBO) As Boolean Implements IRespBicoDAL._validarCheckSumDeRegistroPAF

        Dim sql As String = RespBicoDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        With cmd
            .Parameters.Add("@Cd_Bico", SqlDbType.Int, 10, "Cd_Bico")
            .Parameters.Add("@Cd_Caixa", SqlDbType.Int, 10, "Cd_Caixa")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Dt_RespBico", SqlDbType.DateTime, 10, "Dt_RespBico")
        End With
        With RespBicoBO
            If .CdBico <> 0 Then
                cmd.Parameters("@Cd_Bico").Value = .CdBico
            Else
                cmd.Parameters("@Cd_Bico").Value = System.Convert.DBNull
            End If
            If .CdCaixa <> 0 Then
                cmd.Parameters("@Cd_Caixa").Value = .CdCaixa
            Else
                cmd.Parameters("@Cd_Caixa").Value = System.Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            If .DtRespBico <> #12:00:00 AM# Then
                cmd.Parameters("@Dt_RespBico").Value = .DtRespBico
            Else
                cmd.Parameters("@Dt_RespBico").Value = System.Convert.DBNull
            End If
        End With

        ' A Boolean starts as False, so a nonzero scalar leaves the row reported as not intact.
        Dim registroIntegro As Boolean
        Try
            If cmd.ExecuteScalar = 0 Then
                registroIntegro = True
            End If
            Return registroIntegro
        Catch sqlErr As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, sqlErr), sqlErr)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Updates the closing readings and the sale quantity for one key. All seven values are always
    ''' bound, with no zero or default-Date checks, so 0 is sent as 0.
    ''' </summary>
    Private Sub _alterarRespBico(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdBico As Integer, CdCaixa As Integer, DtRespBico As Date, NoEncerranteEletronicoFechamento As Decimal, NoEncerranteMecanicoFechamento As Decimal, QtVenda As Decimal) Implements IRespBicoDAL._alterarRespBico
        ' The builder receives every value as well, and its placeholders must match the seven
        ' parameter names bound below.
        Dim sql As String = RespBicoDALSQL._alterarRespBicoSQL(CdPessoaUsuaria, CdBico, CdCaixa, DtRespBico, NoEncerranteEletronicoFechamento, NoEncerranteMecanicoFechamento, QtVenda)
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        With cmd
            .Parameters.Add("@CdBico", SqlDbType.Int)
            .Parameters("@CdBico").Value = CdBico
        End With
        With cmd
            .Parameters.Add("@CdCaixa", SqlDbType.Int)
            .Parameters("@CdCaixa").Value = CdCaixa
        End With
        With cmd
            .Parameters.Add("@DtRespBico", SqlDbType.DateTime)
            .Parameters("@DtRespBico").Value = DtRespBico
        End With
        With cmd
            ' These three values are bound as SqlDbType.Decimal, whereas the insert and update
            ' commands declare the same readings as Float.
            .Parameters.Add("@NoEncerranteEletronicoFechamento", SqlDbType.Decimal)
            .Parameters("@NoEncerranteEletronicoFechamento").Value = NoEncerranteEletronicoFechamento
        End With
        With cmd
            .Parameters.Add("@NoEncerranteMecanicoFechamento", SqlDbType.Decimal)
            .Parameters("@NoEncerranteMecanicoFechamento").Value = NoEncerranteMecanicoFechamento
        End With
        With cmd
            .Parameters.Add("@QtVenda", SqlDbType.Decimal)
            .Parameters("@QtVenda").Value = QtVenda
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch sqlErr As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, sqlErr), sqlErr)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Declares the ten insert parameters with their types, sizes and source column names, and
    ''' leaves their values unset for _incluir to fill. SqlClient ignores the size for fixed-length
    ''' types such as Int, Bit, DateTime and Float.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim sql As String = RespBicoDALSQL._consultarSQLInsert()
        Dim cmd As New SqlCommand(sql, conexao)
        With cmd
            .Parameters.Add("@Cd_Bico", SqlDbType.Int, 10, "Cd_Bico")
            .Parameters.Add("@Cd_Caixa", SqlDbType.Int, 10, "Cd_Caixa")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Dt_RespBico", SqlDbType.DateTime, 10, "Dt_RespBico")
            ' Ic_Sincronizado is a Bit, so the property must convert to a Boolean value when
            ' bound.
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_EncerranteEletronicoAbertura", SqlDbType.Float, 15, "No_EncerranteEletronicoAbertura")
            .Parameters.Add("@No_EncerranteEletronicoFechamento", SqlDbType.Float, 15, "No_EncerranteEletronicoFechamento")
            .Parameters.Add("@No_EncerranteMecanicoAbertura", SqlDbType.Float, 15, "No_EncerranteMecanicoAbertura")
            .Parameters.Add("@No_EncerranteMecanicoFechamento", SqlDbType.Float, 15, "No_EncerranteMecanicoFechamento")
            .Parameters.Add("@Qt_Venda", SqlDbType.Float, 15, "Qt_Venda")
        End With

        Return cmd
    End Function

    ''' <summary>
    ''' Declares the same ten parameters as the insert factory, against the update text. Any
    ''' parameter added to one factory has to be added to the other and to both fill blocks.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim sql As String = RespBicoDALSQL._consultarSQLUpdate()
        Dim cmd As New SqlCommand(sql, conexao)
        With cmd
            .Parameters.Add("@Cd_Bico", SqlDbType.Int, 10, "Cd_Bico")
            .Parameters.Add("@Cd_Caixa", SqlDbType.Int, 10, "Cd_Caixa")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Dt_RespBico", SqlDbType.DateTime, 10, "Dt_RespBico")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_EncerranteEletronicoAbertura", SqlDbType.Float, 15, "No_EncerranteEletronicoAbertura")
            .Parameters.Add("@No_EncerranteEletronicoFechamento", SqlDbType.Float, 15, "No_EncerranteEletronicoFechamento")
            .Parameters.Add("@No_EncerranteMecanicoAbertura", SqlDbType.Float, 15, "No_EncerranteMecanicoAbertura")
            .Parameters.Add("@No_EncerranteMecanicoFechamento", SqlDbType.Float, 15, "No_EncerranteMecanicoFechamento")
            .Parameters.Add("@Qt_Venda", SqlDbType.Float, 15, "Qt_Venda")
        End With

        Return cmd
    End Function

    ''' <summary>
    ''' Declares only the four key parameters. The key arguments are not read here; _excluir sets
    ''' the values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdBico As Byte, ByRef CdCaixa As Int32, ByRef CdPessoaUsuaria As Int32, ByRef DtRespBico As Date) As Common.DbCommand

        Dim sql As String = RespBicoDALSQL._consultarSQLDelete()
        Dim cmd As New SqlCommand(sql, conexao)
        With cmd
            .Parameters.Add("@Cd_Bico", SqlDbType.Int, 10, "Cd_Bico")
            .Parameters.Add("@Cd_Caixa", SqlDbType.Int, 10, "Cd_Caixa")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Dt_RespBico", SqlDbType.DateTime, 10, "Dt_RespBico")
        End With

        Return cmd
    End Function

    ''' <summary>
    ''' Builds the row-checksum update with the four key parameters. _atualizarCheckSumDeRegistroPAF
    ''' then fills them from the business object.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim sql As String = RespBicoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim cmd As New SqlCommand(sql, conexao)
        With cmd
            .Parameters.Add("@Cd_Bico", SqlDbType.Int, 10, "Cd_Bico")
            .Parameters.Add("@Cd_Caixa", SqlDbType.Int, 10, "Cd_Caixa")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Dt_RespBico", SqlDbType.DateTime, 10, "Dt_RespBico")
        End With

        Return cmd
    End Function

    ''' <summary>
    ''' The table-checksum command needs no parameters, so it is returned exactly as the builder's
    ''' text defines it.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String = RespBicoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim cmd As New SqlCommand(sql, conexao)
        Return cmd
    End Function

End Class
