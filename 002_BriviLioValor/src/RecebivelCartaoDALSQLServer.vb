' Gives SQL Server data access for card receivables: it reads lists or single records, inserts,
' updates and deletes rows, checks whether a row exists, reads a checksum and the next identifier,
' and returns a reconciliation result set. Each operation gets its SQL text from
' RecebivelCartaoDALSQL, binds it to the connection held by the BancoDeDados argument, adds typed
' parameters, and runs it. SQL Server errors are wrapped in ExecuteSqlException, together with a
' message built from the command and the error. Insert and update fill a prebuilt parameter set
' from a RecebivelCartaoBO, and both map zero keys and default dates to database NULL.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' The interface methods are implemented privately, so callers reach them only through an
''' IRecebivelCartaoDAL reference. No state is kept between calls; each call builds a new command on
''' the connection it is given.
''' </summary>
Public Class RecebivelCartaoDALSqlServer
    Implements IRecebivelCartaoDAL

    Private Function IRecebivelCartaoDAL__consultar(ByRef BDados As BancoDeDados, Optional CdPessoaUsuaria As Integer = Nothing, Optional CdRecebivelCartao As Integer = Nothing) As Common.DbDataReader Implements IRecebivelCartaoDAL._consultar
        Dim sql As String
        Dim comando As SqlCommand
        Dim leitor As SqlDataReader

        ' The builder gets the same two values that decide below which parameters are added, so
        ' the placeholders in its SQL text have to match the parameters added here.
        sql = RecebivelCartaoDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdRecebivelCartao)
        comando = New SqlCommand(sql, BDados.Conexao)
        ' Zero means "no filter" here, so a real key value of 0 can never be searched for.
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add( _
                                "@CdPessoaUsuaria",  _
                                SqlDbType.Int _
                               )
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdRecebivelCartao <> 0 Then
            With comando
                .Parameters.Add( _
                                "@CdRecebivelCartao",  _
                                SqlDbType.Int _
                               )
                .Parameters("@CdRecebivelCartao").Value = CdRecebivelCartao
            End With
        End If
        ' A SqlException is rethrown as ExecuteSqlException, with the original kept as the inner
        ' exception. Any other exception is thrown again without wrapping.
        Try
            leitor = comando.ExecuteReader()
            Return leitor
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Works the same way as the consulting method, but uses the single-record SELECT text. The
    ''' keys are passed ByRef and are not changed here. A key of 0 adds no parameter, so with both
    ''' keys at 0 the SELECT runs without any key parameters.
    ''' </summary>
    Private Function IRecebivelCartaoDAL__obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRecebivelCartao As Integer) As Common.DbDataReader Implements IRecebivelCartaoDAL._obter
        Dim sql As String
        Dim comando As SqlCommand
        Dim leitor As SqlDataReader

        ' As in the consulting method, the builder sees both key values, so its placeholders must
        ' agree with the conditional parameters added below.
        sql = RecebivelCartaoDALSQL._obterSQLSelect(CdPessoaUsuaria, CdRecebivelCartao)
        comando = New SqlCommand(sql, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add( _
                                "@CdPessoaUsuaria",  _
                                SqlDbType.Int _
                               )
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdRecebivelCartao <> 0 Then
            With comando
                .Parameters.Add( _
                                "@CdRecebivelCartao",  _
                                SqlDbType.Int _
                               )
                .Parameters("@CdRecebivelCartao").Value = CdRecebivelCartao
            End With
        End If
        Try
            leitor = comando.ExecuteReader()
            Return leitor
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one row from the business object. The prebuilt command already holds every
    ''' parameter, and each one is filled here before ExecuteNonQuery runs. If a parameter name in
    ''' this method does not match a name added in _consultarComandoIncluir, the indexer lookup
    ''' fails before the command runs.
    ''' </summary>
    Private Sub IRecebivelCartaoDAL__incluir(ByRef BDados As BancoDeDados, ByRef RecebivelCartaoBO As RecebivelCartaoBO) Implements IRecebivelCartaoDAL._incluir
        Dim comando As Common.DbCommand

        ' The parameter set is built fresh from the connection each time, so values never carry
        ' over from an earlier insert.
        comando = Me._consultarComandoIncluir(BDados.Conexao)
        With RecebivelCartaoBO
            ' Key columns use 0 to mean "no value": a key of 0 is stored as NULL, and any other
            ' value is stored as given. For example, CdBandeiraCartao = 0 writes NULL to
            ' Cd_BandeiraCartao, while 3 writes 3.
            If .CdAdministradoraCartao <> 0 Then
                comando.Parameters("@Cd_AdministradoraCartao").Value = .CdAdministradoraCartao
            Else
                comando.Parameters("@Cd_AdministradoraCartao").Value = Convert.DBNull
            End If
            If .CdBandeiraCartao <> 0 Then
                comando.Parameters("@Cd_BandeiraCartao").Value = .CdBandeiraCartao
            Else
                comando.Parameters("@Cd_BandeiraCartao").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' The receivable key itself also follows the zero-to-NULL rule. An object whose
            ' CdRecebivelCartao is still 0 is therefore inserted with a NULL key value.
            If .CdRecebivelCartao <> 0 Then
                comando.Parameters("@Cd_RecebivelCartao").Value = .CdRecebivelCartao
            Else
                comando.Parameters("@Cd_RecebivelCartao").Value = Convert.DBNull
            End If
            ' Comparing a Date with Nothing tests it against the default Date value. An unset date
            ' becomes NULL, and any other date is sent as the column's Date value.
            IF .DtVencimento <> Nothing THEN
                comando.Parameters("@Dt_Vencimento").Value = .DtVencimento
            Else
                comando.Parameters("@Dt_Vencimento").Value = Convert.DBNull
            End IF
            IF .DtVenda <> Nothing THEN
                comando.Parameters("@Dt_Venda").Value = .DtVenda
            Else
                comando.Parameters("@Dt_Venda").Value = Convert.DBNull
            End IF
            ' From here on, a field becomes NULL only when its value is DBNull. Zero amounts and
            ' False flags are sent as real values, unlike the keys above.
            If Not IsDBNull(.IcAtualizar) Then
                comando.Parameters("@Ic_Atualizar").Value = .IcAtualizar
            Else
                comando.Parameters("@Ic_Atualizar").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoRecebivelCartao) Then
                comando.Parameters("@No_TipoRecebivelCartao").Value = .NoTipoRecebivelCartao
            Else
                comando.Parameters("@No_TipoRecebivelCartao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlAjuste) Then
                comando.Parameters("@Vl_Ajuste").Value = .VlAjuste
            Else
                comando.Parameters("@Vl_Ajuste").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlAReceber) Then
                comando.Parameters("@Vl_AReceber").Value = .VlAReceber
            Else
                comando.Parameters("@Vl_AReceber").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlDesconto) Then
                comando.Parameters("@Vl_Desconto").Value = .VlDesconto
            Else
                comando.Parameters("@Vl_Desconto").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlJurosAntecipacao) Then
                comando.Parameters("@Vl_JurosAntecipacao").Value = .VlJurosAntecipacao
            Else
                comando.Parameters("@Vl_JurosAntecipacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlRecebido) Then
                comando.Parameters("@Vl_Recebido").Value = .VlRecebido
            Else
                comando.Parameters("@Vl_Recebido").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlSaldo) Then
                comando.Parameters("@Vl_Saldo").Value = .VlSaldo
            Else
                comando.Parameters("@Vl_Saldo").Value = Convert.DBNull
            End If
        End With
        ' A SqlException from the insert becomes ExecuteSqlException, whose message combines the
        ' command and the error. Other exceptions propagate without wrapping.
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Updates one row from the business object. It uses the same field-to-parameter rules as the
    ''' insert: zero keys and default dates become NULL, and other fields become NULL only when they
    ''' are DBNull. Which row is affected depends on the UPDATE text from _consultarSQLUpdate.
    ''' </summary>
    Private Sub IRecebivelCartaoDAL__alterar(ByRef BDados As BancoDeDados, ByRef RecebivelCartaoBO As RecebivelCartaoBO) Implements IRecebivelCartaoDAL._alterar
        Dim comando As Common.DbCommand

        ' The parameter names and types come from _consultarComandoAtualizar and must match the
        ' names used in the assignments below.
        comando = Me._consultarComandoAtualizar(BDados.Conexao)
        With RecebivelCartaoBO
            If .CdAdministradoraCartao <> 0 Then
                comando.Parameters("@Cd_AdministradoraCartao").Value = .CdAdministradoraCartao
            Else
                comando.Parameters("@Cd_AdministradoraCartao").Value = Convert.DBNull
            End If
            If .CdBandeiraCartao <> 0 Then
                comando.Parameters("@Cd_BandeiraCartao").Value = .CdBandeiraCartao
            Else
                comando.Parameters("@Cd_BandeiraCartao").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' Zero keys are sent as NULL, so an object with CdPessoaUsuaria or CdRecebivelCartao
            ' still at 0 sends NULL for that key.
            If .CdRecebivelCartao <> 0 Then
                comando.Parameters("@Cd_RecebivelCartao").Value = .CdRecebivelCartao
            Else
                comando.Parameters("@Cd_RecebivelCartao").Value = Convert.DBNull
            End If
            ' The default Date value counts as "no date" and is written as NULL.
            IF .DtVencimento <> Nothing THEN
                comando.Parameters("@Dt_Vencimento").Value = .DtVencimento
            Else
                comando.Parameters("@Dt_Vencimento").Value = Convert.DBNull
            End IF
            IF .DtVenda <> Nothing THEN
                comando.Parameters("@Dt_Venda").Value = .DtVenda
            Else
                comando.Parameters("@Dt_Venda").Value = Convert.DBNull
            End IF
            ' Flags and amounts are sent unchanged unless they are DBNull, so 0 and False reach
            ' the database as values.
            If Not IsDBNull(.IcAtualizar) Then
                comando.Parameters("@Ic_Atualizar").Value = .IcAtualizar
            Else
                comando.Parameters("@Ic_Atualizar").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoRecebivelCartao) Then
                comando.Parameters("@No_TipoRecebivelCartao").Value = .NoTipoRecebivelCartao
            Else
                comando.Parameters("@No_TipoRecebivelCartao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlAjuste) Then
                comando.Parameters("@Vl_Ajuste").Value = .VlAjuste
            Else
                comando.Parameters("@Vl_Ajuste").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlAReceber) Then
                comando.Parameters("@Vl_AReceber").Value = .VlAReceber
            Else
                comando.Parameters("@Vl_AReceber").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlDesconto) Then
                comando.Parameters("@Vl_Desconto").Value = .VlDesconto
            Else
                comando.Parameters("@Vl_Desconto").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlJurosAntecipacao) Then
                comando.Parameters("@Vl_JurosAntecipacao").Value = .VlJurosAntecipacao
            Else
                comando.Parameters("@Vl_JurosAntecipacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlRecebido) Then
                comando.Parameters("@Vl_Recebido").Value = .VlRecebido
            Else
                comando.Parameters("@Vl_Recebido").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlSaldo) Then
                comando.Parameters("@Vl_Saldo").Value = .VlSaldo
            Else
                comando.Parameters("@Vl_Saldo").Value = Convert.DBNull
            End If
        End With
        ' The UPDATE runs once. Its SqlException is wrapped in the same way as in the other
        ' methods.
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by the two keys. Unlike insert and update, the values are assigned directly with no
    ''' zero-to-NULL step, so a key of 0 is sent as 0.
    ''' </summary>
    Private Sub IRecebivelCartaoDAL__excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRecebivelCartao As Integer) Implements IRecebivelCartaoDAL._excluir
        Dim comando As Common.DbCommand

        ' The builder declares both key parameters but gives them no values, so the two
        ' assignments that follow must run before the command executes.
        comando = Me._consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdRecebivelCartao)
        ' For example, CdPessoaUsuaria = 7 and CdRecebivelCartao = 0 give @Cd_PessoaUsuaria = 7
        ' and @Cd_RecebivelCartao = 0.
        comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        comando.Parameters("@Cd_RecebivelCartao").Value = CdRecebivelCartao
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the existence query returns a non-empty scalar. It uses the same conditional
    ''' key parameters as the read methods, so a key of 0 adds no parameter.
    ''' </summary>
    Private Function IRecebivelCartaoDAL__existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRecebivelCartao As Integer) As Boolean Implements IRecebivelCartaoDAL._existe
        Dim sql As String
        Dim comando As SqlCommand
        Dim retorno As String

        ' The builder gets both keys, and its placeholders must agree with the parameters added
        ' below.
        sql = RecebivelCartaoDALSQL._existeSQLSelect(CdPessoaUsuaria, CdRecebivelCartao)
        comando = New SqlCommand(sql, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add( _
                                "@CdPessoaUsuaria",  _
                                SqlDbType.Int _
                               )
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdRecebivelCartao <> 0 Then
            With comando
                .Parameters.Add( _
                                "@CdRecebivelCartao",  _
                                SqlDbType.Int _
                               )
                .Parameters("@CdRecebivelCartao").Value = CdRecebivelCartao
            End With
        End If
        Try
            ' The scalar object is converted implicitly to String, because the variable is
            ' declared as String.
            retorno = comando.ExecuteScalar()
            ' In Visual Basic a Nothing string compares equal to String.Empty. So when no row
            ' comes back, ExecuteScalar yields Nothing and the method returns False, while any
            ' non-empty text returns True.
            If retorno <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the result of the identifier query, converted implicitly to Integer. No parameters
    ''' are added, so the SQL text has to stand on its own.
    ''' </summary>
    Private Function IRecebivelCartaoDAL__consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IRecebivelCartaoDAL._consultarIdentificador
        Dim sql As String
        Dim comando As SqlCommand

        sql = RecebivelCartaoDALSQL._consultarSQLSelectIdentificador()
        comando = New SqlCommand(sql, BDados.Conexao)
        Try
            ' The Object returned by ExecuteScalar is converted to Integer when the method
            ' returns, and Nothing becomes 0.
            Return comando.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the checksum value for the given keys, or 0 when the query yields DBNull. The keys
    ''' add parameters only when they are nonzero, as in the other reads.
    ''' </summary>
    Private Function IRecebivelCartaoDAL__obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRecebivelCartao As Integer) As Integer Implements IRecebivelCartaoDAL._obterNoCheckSum
        Dim sql As String
        Dim comando As SqlCommand

        sql = RecebivelCartaoDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdRecebivelCartao)
        comando = New SqlCommand(sql, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add( _
                                "@CdPessoaUsuaria",  _
                                SqlDbType.Int _
                               )
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdRecebivelCartao <> 0 Then
            With comando
                .Parameters.Add( _
                                "@CdRecebivelCartao",  _
                                SqlDbType.Int _
                               )
                .Parameters("@CdRecebivelCartao").Value = CdRecebivelCartao
            End With
        End If
        Try
            ' The scalar is read once here only to test for DBNull, and a DBNull result gives 0.
            If IsDBNull(comando.ExecuteScalar()) Then
                Return 0
            Else
                ' When the first result was not DBNull, the query is run again and this second
                ' result is what gets returned, converted to Integer.
                Return comando.ExecuteScalar()
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader for the reconciliation query over a date range for one user, and the
    ''' caller must close it. Each filter is added as a parameter only when it is set, meaning a
    ''' nonzero user and non-default dates.
    ''' </summary>
    Private Function IRecebivelCartaoDAL__conciliacaoRecebimento(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicial As Date, DtFinal As Date) As Common.DbDataReader Implements IRecebivelCartaoDAL._conciliacaoRecebimento
        Dim sql As String
        Dim comando As SqlCommand
        Dim leitor As SqlDataReader

        ' The SQL text is built with no arguments, so it is the same whichever filters are
        ' supplied. Only the parameter list changes.
        sql = RecebivelCartaoDALSQL._conciliacaoRecebimentoSQL()
        comando = New SqlCommand(sql, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add( _
                                "@CdPessoaUsuaria",  _
                                SqlDbType.Int _
                               )
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' A DtInicial equal to the default Date adds no @DtInicial parameter. For example, passing
        ' only DtFinal adds @CdPessoaUsuaria (if nonzero) and @DtFinal.
        If DtInicial <> Nothing Then
            With comando
                .Parameters.Add( _
                                "@DtInicial", _
                                SqlDbType.Date _
                               )
                .Parameters("@DtInicial").Value = DtInicial
            End With
        End If
        ' Both dates are sent as SqlDbType.Date, so any time-of-day part is not carried into the
        ' parameter.
        If DtFinal <> Nothing Then
            With comando
                .Parameters.Add( _
                                "@DtFinal", _
                                SqlDbType.Date _
                               )
                .Parameters("@DtFinal").Value = DtFinal
            End With
        End If
        Try
            ' The reader stays open on BDados.Conexao. That connection is busy until the caller
            ' finishes with the reader, unless it allows several active result sets.
            leitor = comando.ExecuteReader()
            Return leitor
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds the INSERT command with every column parameter declared but no values set. The insert
    ''' method fills all of them by name. Parameter names here must match both the insert method and
    ''' the placeholders in _consultarSQLInsert.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String
        Dim comando As SqlCommand

        sql = RecebivelCartaoDALSQL._consultarSQLInsert()
        comando = New SqlCommand(sql, conexao)
        With comando
            ' The fourth argument is the parameter's source column, which a DbDataAdapter would
            ' use to map DataRow columns. The insert method here sets values directly instead.
            .Parameters.Add( _
                            "@Cd_AdministradoraCartao", _
                            SqlDbType.Int, _
                            10, _
                            "Cd_AdministradoraCartao" _
                          )
            .Parameters.Add( _
                            "@Cd_BandeiraCartao", _
                            SqlDbType.Int, _
                            10, _
                            "Cd_BandeiraCartao" _
                          )
            .Parameters.Add( _
                            "@Cd_PessoaUsuaria", _
                            SqlDbType.Int, _
                            10, _
                            "Cd_PessoaUsuaria" _
                          )
            .Parameters.Add( _
                            "@Cd_RecebivelCartao", _
                            SqlDbType.Int, _
                            10, _
                            "Cd_RecebivelCartao" _
                          )
            ' Date parameters are typed as SqlDbType.Date, so only the date part of DtVencimento
            ' and DtVenda is stored.
            .Parameters.Add( _
                            "@Dt_Vencimento", _
                            SqlDbType.Date, _
                            10, _
                            "Dt_Vencimento" _
                          )
            .Parameters.Add( _
                            "@Dt_Venda", _
                            SqlDbType.Date, _
                            10, _
                            "Dt_Venda" _
                          )
            ' The flag columns are typed as Bit, so the insert method's Boolean values map to 0 or
            ' 1.
            .Parameters.Add( _
                            "@Ic_Atualizar", _
                            SqlDbType.Bit, _
                            6, _
                            "Ic_Atualizar" _
                          )
            .Parameters.Add( _
                            "@Ic_Sincronizado", _
                            SqlDbType.Bit, _
                            6, _
                            "Ic_Sincronizado" _
                          )
            ' No_TipoRecebivelCartao is declared as Int here, so the value assigned to it must
            ' convert to an integer.
            .Parameters.Add( _
                            "@No_TipoRecebivelCartao", _
                            SqlDbType.Int, _
                            10, _
                            "No_TipoRecebivelCartao" _
                          )
            ' Amounts are typed as Decimal with no precision or scale set here.
            .Parameters.Add( _
                            "@Vl_Ajuste", _
                            SqlDbType.Decimal, _
                            15, _
                            "Vl_Ajuste" _
                          )
            .Parameters.Add( _
                            "@Vl_AReceber", _
                            SqlDbType.Decimal, _
                            15, _
                            "Vl_AReceber" _
                          )
            .Parameters.Add( _
                            "@Vl_Desconto", _
                            SqlDbType.Decimal, _
                            15, _
                            "Vl_Desconto" _
                          )
            .Parameters.Add( _
                            "@Vl_JurosAntecipacao", _
                            SqlDbType.Decimal, _
                            15, _
                            "Vl_JurosAntecipacao" _
                          )
            .Parameters.Add( _
                            "@Vl_Recebido", _
                            SqlDbType.Decimal, _
                            15, _
                            "Vl_Recebido" _
                          )
            .Parameters.Add( _
                            "@Vl_Saldo", _
                            SqlDbType.Decimal, _
                            15, _
                            "Vl_Saldo" _
                          )
        End With
        Return comando
    End Function

    ''' <summary>
    ''' Builds the UPDATE command with the same fifteen parameters, types and source columns as the
    ''' insert builder. The update method relies on these exact names.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String
        Dim comando As SqlCommand

        ' The UPDATE text must use these same placeholder names, including both keys, which sit
        ' alongside the other column parameters.
        sql = RecebivelCartaoDALSQL._consultarSQLUpdate()
        comando = New SqlCommand(sql, conexao)
        With comando
            .Parameters.Add( _
                            "@Cd_AdministradoraCartao", _
                            SqlDbType.Int, _
                            10, _
                            "Cd_AdministradoraCartao" _
                          )
            .Parameters.Add( _
                            "@Cd_BandeiraCartao", _
                            SqlDbType.Int, _
                            10, _
                            "Cd_BandeiraCartao" _
                          )
            .Parameters.Add( _
                            "@Cd_PessoaUsuaria", _
                            SqlDbType.Int, _
                            10, _
                            "Cd_PessoaUsuaria" _
                          )
            .Parameters.Add( _
                            "@Cd_RecebivelCartao", _
                            SqlDbType.Int, _
                            10, _
                            "Cd_RecebivelCartao" _
                          )
            .Parameters.Add( _
                            "@Dt_Vencimento", _
                            SqlDbType.Date, _
                            10, _
                            "Dt_Vencimento" _
                          )
            .Parameters.Add( _
                            "@Dt_Venda", _
                            SqlDbType.Date, _
                            10, _
                            "Dt_Venda" _
                          )
            .Parameters.Add( _
                            "@Ic_Atualizar", _
                            SqlDbType.Bit, _
                            6, _
                            "Ic_Atualizar" _
                          )
            .Parameters.Add( _
                            "@Ic_Sincronizado", _
                            SqlDbType.Bit, _
                            6, _
                            "Ic_Sincronizado" _
                          )
            .Parameters.Add( _
                            "@No_TipoRecebivelCartao", _
                            SqlDbType.Int, _
                            10, _
                            "No_TipoRecebivelCartao" _
                          )
            .Parameters.Add( _
                            "@Vl_Ajuste", _
                            SqlDbType.Decimal, _
                            15, _
                            "Vl_Ajuste" _
                          )
            .Parameters.Add( _
                            "@Vl_AReceber", _
                            SqlDbType.Decimal, _
                            15, _
                            "Vl_AReceber" _
                          )
            .Parameters.Add( _
                            "@Vl_Desconto", _
                            SqlDbType.Decimal, _
                            15, _
                            "Vl_Desconto" _
                          )
            .Parameters.Add( _
                            "@Vl_JurosAntecipacao", _
                            SqlDbType.Decimal, _
                            15, _
                            "Vl_JurosAntecipacao" _
                          )
            .Parameters.Add( _
                            "@Vl_Recebido", _
                            SqlDbType.Decimal, _
                            15, _
                            "Vl_Recebido" _
                          )
            .Parameters.Add( _
                            "@Vl_Saldo", _
                            SqlDbType.Decimal, _
                            15, _
                            "Vl_Saldo" _
                          )
        End With
        Return comando
    End Function

    ''' <summary>
    ''' Builds the DELETE command with the two key parameters declared and left without values. The
    ''' delete method assigns both values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdRecebivelCartao As Integer) As Common.DbCommand
        Dim sql As String
        Dim comando As SqlCommand

        ' The DELETE text from _consultarSQLDelete must use @Cd_PessoaUsuaria and
        ' @Cd_RecebivelCartao, which are the only parameters declared here.
        sql = RecebivelCartaoDALSQL._consultarSQLDelete()
        comando = New SqlCommand(sql, conexao)
        With comando
            .Parameters.Add( _
                            "@Cd_PessoaUsuaria", _
                            SqlDbType.Int, _
                            10, _
                            "Cd_PessoaUsuaria" _
                          )
            .Parameters.Add( _
                            "@Cd_RecebivelCartao", _
                            SqlDbType.Int, _
                            10, _
                            "Cd_RecebivelCartao" _
                          )
        End With
        Return comando
    End Function

End Class
