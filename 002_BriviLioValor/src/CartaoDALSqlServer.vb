''' <summary>
''' Implements the card data-access contract ICartaoDAL against SQL Server by turning each request
''' into a SqlCommand on the connection held by BancoDeDados. SQL text comes from CartaoDALSQL; the
''' methods here only create the command, attach typed parameters and execute it, then return a data
''' reader, a value derived from a scalar, or nothing. Queries add a parameter only for a filter
''' that is non-zero or non-blank. Insert, update and checksum commands get fixed parameter sets
''' from the shared factory methods at the end, and zero or Nothing becomes a database NULL. Every
''' executing method rethrows a SqlException as ExecuteSqlException, built from the command and the
''' error, with the original as the inner exception. The interface methods are Private, so callers
''' reach them only through ICartaoDAL.
''' </summary>
Public Class CartaoDALSqlServer
    Implements ICartaoDAL


    ''' <summary>
    ''' Searches cards by any mix of six optional filters and returns an open reader over the
    ''' matching rows. An argument left at 0 or at a blank string counts as no filter. The same
    ''' arguments go to CartaoDALSQL._consultarSQLSelect, and any placeholder in the text it returns
    ''' with no matching parameter below makes execution raise a SqlException. The caller owns the
    ''' returned reader and should close it: while it is open, SqlClient lets the connection run no
    ''' other command unless multiple active result sets are enabled.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCartao As System.Int32 = 0, Optional ByVal CdCnpjCpf As System.String = "", Optional ByVal CdIEstRg As System.String = "", Optional ByVal CdPessoaUsuaria As System.Int32 = 0, Optional ByVal CdTipoCartao As System.Int32 = 0, Optional ByVal NmPessoa As System.String = "") As Common.DbDataReader Implements ICartaoDAL._consultar
        Dim SQLQuery As String = CartaoDALSQL._consultarSQLSelect(CdCartao, CdCnpjCpf, CdIEstRg, CdPessoaUsuaria, CdTipoCartao, NmPessoa)
        Dim Comando As New SqlClient.SqlCommand(SQLQuery, BDados.Conexao)


        ' Zero is the no-filter value for integer keys, so a code of 0 can never be searched for;
        ' e.g. CdCartao = 15 adds @CdCartao = 15, while CdCartao = 0 adds nothing.
        If CdCartao <> 0 Then
            With Comando
                .Parameters.Add("@CdCartao", SqlDbType.Int)
                .Parameters("@CdCartao").Value = CdCartao
            End With
        End If

        ' Trim makes a whitespace-only string count as absent, so "   " adds no parameter. The
        ' string arguments must not be Nothing, because Trim is called on them before any test.
        If CdCnpjCpf.Trim <> "" Then
            With Comando
                .Parameters.Add("@CdCnpjCpf", SqlDbType.VarChar)
                .Parameters("@CdCnpjCpf").Value = CdCnpjCpf
            End With
        End If

        If CdIEstRg.Trim <> "" Then
            With Comando
                .Parameters.Add("@CdIEstRg", SqlDbType.VarChar)
                .Parameters("@CdIEstRg").Value = CdIEstRg
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoCartao <> 0 Then
            With Comando
                .Parameters.Add("@CdTipoCartao", SqlDbType.Int)
                .Parameters("@CdTipoCartao").Value = CdTipoCartao
            End With
        End If

        ' Only the blank test uses the trimmed form; the value is sent as given, e.g. " X " goes
        ' to the server with its spaces.
        If NmPessoa.Trim <> "" Then
            With Comando
                .Parameters.Add("@NmPessoa", SqlDbType.VarChar)
                .Parameters("@NmPessoa").Value = NmPessoa
            End With
        End If

        Try
            Dim DR As SqlClient.SqlDataReader
            ' ExecuteReader needs BDados.Conexao to be open already, since nothing here opens it;
            ' the reader is returned unread, so the caller consumes the rows.
            DR = Comando.ExecuteReader()
            Return DR
        Catch SQLEx As SqlClient.SqlException
            Throw (New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Comando, SQLEx), SQLEx))
        Catch ex As Exception
            ' Any exception other than a SqlException is thrown on to the caller with its type
            ' unchanged.
            Throw ex
        End Try
    End Function

    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdCartao As System.Int32, ByRef CdPessoaUsuaria As System.Int32, ByRef CdTipoCartao As System.Int32) As Common.DbDataReader Implements ICartaoDAL._obter

        Dim SQLQuery As String = CartaoDALSQL._obterSQLSelect(CdCartao, CdPessoaUsuaria, CdTipoCartao)
        Dim Comando As New SqlClient.SqlCommand(SQLQuery, BDados.Conexao)

        If CdCartao <> 0 Then
            With Comando
                .Parameters.Add("@CdCartao", SqlDbType.Int)
                .Parameters("@CdCartao").Value = CdCartao
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoCartao <> 0 Then
            With Comando
                .Parameters.Add("@CdTipoCartao", SqlDbType.Int)
                .Parameters("@CdTipoCartao").Value = CdTipoCartao
            End With
        End If

        Try
            Dim DR As SqlClient.SqlDataReader
            DR = Comando.ExecuteReader()
            Return DR
        Catch SQLEx As SqlClient.SqlException
            Throw (New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Comando, SQLEx), SQLEx))
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one card row from CartaoBO through the nine-parameter command from
    ''' _consultarComandoIncluir. Each of the nine parameters is assigned below; a parameter whose
    ''' Value stayed unset would not be sent and the statement would then fail.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef CartaoBO As CartaoBO) Implements ICartaoDAL._incluir
        With BDados
            Dim Comando As Common.DbCommand
            Comando = CartaoDALSqlServer._consultarComandoIncluir(.Conexao)

            With CartaoBO
                ' Integer fields use 0 as "no value": CdCartao = 0 is stored as NULL, and CdCartao
                ' = 12 as 12.
                If .CdCartao <> 0 Then
                    Comando.Parameters("@Cd_Cartao").Value = .CdCartao
                Else
                    Comando.Parameters("@Cd_Cartao").Value = Convert.DBNull
                End If

                If .CdCliente <> 0 Then
                    Comando.Parameters("@Cd_Cliente").Value = .CdCliente
                Else
                    Comando.Parameters("@Cd_Cliente").Value = Convert.DBNull
                End If

                ' A string field becomes NULL only when it is Nothing; an empty string is sent as
                ' an empty string, so CdCnpjCpf = "" is stored as '' and not as NULL.
                If Not .CdCnpjCpf Is Nothing Then
                    Comando.Parameters("@Cd_CnpjCpf").Value = .CdCnpjCpf
                Else
                    Comando.Parameters("@Cd_CnpjCpf").Value = Convert.DBNull
                End If

                If Not .CdIEstRg Is Nothing Then
                    Comando.Parameters("@Cd_IEstRg").Value = .CdIEstRg
                Else
                    Comando.Parameters("@Cd_IEstRg").Value = Convert.DBNull
                End If

                If .CdPessoaUsuaria <> 0 Then
                    Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If

                If .CdTipoCartao <> 0 Then
                    Comando.Parameters("@Cd_TipoCartao").Value = .CdTipoCartao
                Else
                    Comando.Parameters("@Cd_TipoCartao").Value = Convert.DBNull
                End If

                ' IcSincronizado and NoTipoPessoa are tested with IsDBNull rather than against 0
                ' or Nothing, so a 0 or False here is sent as that value, and only a DBNull
                ' becomes NULL.
                If Not IsDBNull(.IcSincronizado) Then
                    Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If

                If Not .NmPessoa Is Nothing Then
                    Comando.Parameters("@Nm_Pessoa").Value = .NmPessoa
                Else
                    Comando.Parameters("@Nm_Pessoa").Value = Convert.DBNull
                End If

                If Not IsDBNull(.NoTipoPessoa) Then
                    Comando.Parameters("@No_TipoPessoa").Value = .NoTipoPessoa
                Else
                    Comando.Parameters("@No_TipoPessoa").Value = Convert.DBNull
                End If
            End With

            Try
                ' Runs the insert on BDados.Conexao, which must already be open; the affected row
                ' count is not checked.
                Comando.ExecuteNonQuery()
            Catch SQLEx As SqlClient.SqlException
                Throw (New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Comando, SQLEx), SQLEx))
            Catch EX As Exception
                Throw EX
            End Try

        End With

    End Sub
    ''' <summary>
    ''' Updates a card row with the same field mapping as _incluir, using the command from
    ''' _consultarComandoAtualizar: non-zero integers and non-Nothing strings are sent as they are,
    ''' and the rest as NULL. The row count from ExecuteNonQuery is ignored, so an update that
    ''' matches no row completes without error.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef CartaoBO As CartaoBO) Implements ICartaoDAL._alterar
        With BDados
            Dim Comando As Common.DbCommand
            Comando = CartaoDALSqlServer._consultarComandoAtualizar(.Conexao)

            With CartaoBO
                ' Key fields are bound like any other field, so a zero key part becomes NULL; e.g.
                ' CdTipoCartao = 0 sends @Cd_TipoCartao as NULL, and how that NULL is matched
                ' depends on the SQL from _consultarSQLUpdate.
                If .CdCartao <> 0 Then
                    Comando.Parameters("@Cd_Cartao").Value = .CdCartao
                Else
                    Comando.Parameters("@Cd_Cartao").Value = Convert.DBNull
                End If

                If .CdCliente <> 0 Then
                    Comando.Parameters("@Cd_Cliente").Value = .CdCliente
                Else
                    Comando.Parameters("@Cd_Cliente").Value = Convert.DBNull
                End If

                If Not .CdCnpjCpf Is Nothing Then
                    Comando.Parameters("@Cd_CnpjCpf").Value = .CdCnpjCpf
                Else
                    Comando.Parameters("@Cd_CnpjCpf").Value = Convert.DBNull
                End If

                If Not .CdIEstRg Is Nothing Then
                    Comando.Parameters("@Cd_IEstRg").Value = .CdIEstRg
                Else
                    Comando.Parameters("@Cd_IEstRg").Value = Convert.DBNull
                End If

                If .CdPessoaUsuaria <> 0 Then
                    Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If

                If .CdTipoCartao <> 0 Then
                    Comando.Parameters("@Cd_TipoCartao").Value = .CdTipoCartao
                Else
                    Comando.Parameters("@Cd_TipoCartao").Value = Convert.DBNull
                End If

                If Not IsDBNull(.IcSincronizado) Then
                    Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If

                If Not .NmPessoa Is Nothing Then
                    Comando.Parameters("@Nm_Pessoa").Value = .NmPessoa
                Else
                    Comando.Parameters("@Nm_Pessoa").Value = Convert.DBNull
                End If

                If Not IsDBNull(.NoTipoPessoa) Then
                    Comando.Parameters("@No_TipoPessoa").Value = .NoTipoPessoa
                Else
                    Comando.Parameters("@No_TipoPessoa").Value = Convert.DBNull
                End If
            End With

            Try
                Comando.ExecuteNonQuery()
            Catch SQLEx As SqlClient.SqlException
                Throw (New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Comando, SQLEx), SQLEx))
            Catch EX As Exception
                Throw EX
            End Try

        End With

    End Sub
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCartao As System.Int32, ByRef CdPessoaUsuaria As System.Int32, ByRef CdTipoCartao As System.Int32) Implements ICartaoDAL._excluir
        With BDados
            Dim Comando As Common.DbCommand
            Comando = CartaoDALSqlServer._consultarComandoExcluir(.Conexao, CdCartao, CdPessoaUsuaria, CdTipoCartao)

            With Comando
                ' These names use underscores (@Cd_Cartao) and must match the ones created by
                ' _consultarComandoExcluir; looking up a name the collection lacks throws.
                Comando.Parameters("@Cd_Cartao").Value = CdCartao
                Comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
                Comando.Parameters("@Cd_TipoCartao").Value = CdTipoCartao
            End With

            Try
                Comando.ExecuteNonQuery()
            Catch SQLEx As SqlClient.SqlException
                Throw (New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Comando, SQLEx), SQLEx))
            Catch EX As Exception
                Throw EX
            End Try

        End With

    End Sub

    ''' <summary>
    ''' Answers whether a card exists for the given key parts, from the single value returned by the
    ''' query from _existeSQLSelect. As in _obter, key parts left at 0 get no parameter.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdCartao As System.Int32, ByRef CdPessoaUsuaria As System.Int32, ByRef CdTipoCartao As System.Int32) As System.Boolean Implements ICartaoDAL._existe

        Dim SQLQuery As String = CartaoDALSQL._existeSQLSelect(CdCartao, CdPessoaUsuaria, CdTipoCartao)
        Dim Comando As New SqlClient.SqlCommand(SQLQuery, BDados.Conexao)
        Dim Resultado As String

        If CdCartao <> 0 Then
            With Comando
                .Parameters.Add("@CdCartao", SqlDbType.Int)
                .Parameters("@CdCartao").Value = CdCartao
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoCartao <> 0 Then
            With Comando
                .Parameters.Add("@CdTipoCartao", SqlDbType.Int)
                .Parameters("@CdTipoCartao").Value = CdTipoCartao
            End With
        End If

        Try
            ' ExecuteScalar yields the first column of the first row, or Nothing when there are no
            ' rows. Assigning it to a String converts it to text, and VB compares Nothing as equal
            ' to String.Empty. So no rows gives False, a first column that reads as "1" gives
            ' True, and a value converting to an empty string also gives False.
            Resultado = Comando.ExecuteScalar
            If Resultado <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch SQLEx As SqlClient.SqlException
            Throw (New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Comando, SQLEx), SQLEx))
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the single value from _consultarSQLSelectIdentificador converted to Int32. When the
    ''' query returns no rows, ExecuteScalar gives Nothing and CType turns it into 0, so an empty
    ''' answer and a real 0 look the same to the caller.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As System.Int32 Implements ICartaoDAL._consultarIdentificador

        Dim SQLQuery As String = CartaoDALSQL._consultarSQLSelectIdentificador()
        Dim Comando As New SqlClient.SqlCommand(SQLQuery, BDados.Conexao)

        Try
            Return CType(Comando.ExecuteScalar, System.Int32)
        Catch SQLEx As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Comando, SQLEx), SQLEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads a single stored number for the card identified by the three key parts and returns 0
    ''' when the database value is NULL. As in _obter, key parts left at 0 are not bound.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCartao As System.Int32, ByRef CdPessoaUsuaria As System.Int32, ByRef CdTipoCartao As System.Int32) As System.Int32 Implements ICartaoDAL._obterNoCheckSum

        Dim SQLQuery As String = CartaoDALSQL._obterNoCheckSumSQLSelect(CdCartao, CdPessoaUsuaria, CdTipoCartao)
        Dim Comando As New SqlClient.SqlCommand(SQLQuery, BDados.Conexao)

        If CdCartao <> 0 Then
            With Comando
                .Parameters.Add("@CdCartao", SqlDbType.Int)
                .Parameters("@CdCartao").Value = CdCartao
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoCartao <> 0 Then
            With Comando
                .Parameters.Add("@CdTipoCartao", SqlDbType.Int)
                .Parameters("@CdTipoCartao").Value = CdTipoCartao
            End With
        End If

        Try
            ' The query runs once for the NULL test and, when the value is not NULL, runs again
            ' for the value returned; both runs use the same parameters. With no rows
            ' ExecuteScalar gives Nothing, which IsDBNull does not count as NULL, and the second
            ' result then converts to 0.
            If IsDBNull(Comando.ExecuteScalar()) Then
                Return 0
            Else
                Return Comando.ExecuteScalar
            End If
        Catch SQLEx As SqlClient.SqlException
            Throw (New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Comando, SQLEx), SQLEx))
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the statement from _selectUpDateCheckSumDeRegistroPAFSQL for one card, identified by
    ''' the three key fields of CartaoBO; no other field of CartaoBO is read.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef CartaoBO As BriviLio.Valor.CartaoBO) Implements ICartaoDAL._atualizarCheckSumDeRegistroPAF


        With BDados

            Dim Comando As Common.DbCommand

            Comando = CartaoDALSqlServer._obterComandoCheckSumDeRegistroPAF(.Conexao)

            With CartaoBO
                ' A zero key part is sent as NULL rather than left out, because the parameter set
                ' from _obterComandoCheckSumDeRegistroPAF is fixed; e.g. CdPessoaUsuaria = 0 sends
                ' @Cd_PessoaUsuaria as NULL.
                If .CdCartao <> 0 Then
                    Comando.Parameters("@Cd_Cartao").Value = .CdCartao
                Else
                    Comando.Parameters("@Cd_Cartao").Value = Convert.DBNull
                End If

                If .CdPessoaUsuaria <> 0 Then
                    Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If

                If .CdTipoCartao <> 0 Then
                    Comando.Parameters("@Cd_TipoCartao").Value = .CdTipoCartao
                Else
                    Comando.Parameters("@Cd_TipoCartao").Value = Convert.DBNull
                End If

            End With

            Try
                'Executamos o comando no banco de dados
                Comando.ExecuteNonQuery()

            Catch SQLEx As SqlClient.SqlException
                Throw (New BriviLio.Valor.ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Comando, SQLEx), SQLEx))

            Catch EX As Exception
                Throw EX

            End Try

        End With
    End Sub

    ''' <summary>
    ''' Runs the parameterless statement from _selectUpDateCheckSumDeTabelaPAFSQL on BDados.Conexao;
    ''' no card data is passed in.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ICartaoDAL._atualizarCheckSumDeTabelaPAF
        With BDados

            Dim Comando As Common.DbCommand

            Comando = CartaoDALSqlServer._obterComandoAtualizarCheckSumDeTabelaPAF(.Conexao)

            Try
                'Executamos o comando no banco de dados
                Comando.ExecuteNonQuery()

            Catch SQLEx As SqlClient.SqlException
                Throw (New BriviLio.Valor.ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Comando, SQLEx), SQLEx))

            Catch EX As Exception
                Throw EX

            End Try

        End With
    End Sub

    ''' <summary>
    ''' Returns True only when the single value from _selectValidarCheckSumDeTabelaPAFSQL equals 0;
    ''' e.g. 0 gives True and 3 gives False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ICartaoDAL._validarCheckSumDeTabelaPAF

        Dim SQLQuery As String = CartaoDALSQL._selectValidarCheckSumDeTabelaPAFSQL
        Dim Comando As New SqlClient.SqlCommand(SQLQuery, BDados.Conexao())
        'Valor a ser retornado
        Dim returnVal As Boolean = False

        Try
            ' ExecuteScalar returns Object, so VB does the comparison with 0 by late-bound
            ' conversion at run time. A value that cannot be converted to a number raises an
            ' exception, which the second Catch throws on.
            If Comando.ExecuteScalar = 0 Then
                returnVal = True
            End If

            Return returnVal

        Catch SQLEx As SqlClient.SqlException
            Throw (New BriviLio.Valor.ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Comando, SQLEx), SQLEx))

        Catch ex As Exception
            Throw ex

        End Try
    End Function

    ''' <summary>
    ''' Checks one card the same way: the query from _selectValidarCheckSumDeRegistroPAFSQL gets the
    ''' three key fields of CartaoBO, with zero parts sent as NULL. The result is True only when its
    ''' single value equals 0.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CartaoBO As CartaoBO) As Boolean Implements ICartaoDAL._validarCheckSumDeRegistroPAF
        'Montamos nossa SQLQuery
        Dim SQLQuery As String = CartaoDALSQL._selectValidarCheckSumDeRegistroPAFSQL
        'Criamos com o comando que será executado no banco
        Dim Comando As New SqlClient.SqlCommand(SQLQuery, BDados.Conexao())
        'Valor a ser retornado
        Dim returnVal As Boolean

        ' These parameters are created here rather than by a shared factory, so their names must
        ' match the placeholders in _selectValidarCheckSumDeRegistroPAFSQL. The size and source
        ' column arguments have no effect when an Int parameter is executed directly.
        Comando.Parameters.Add("@Cd_Cartao", SqlDbType.Int, 10, "Cd_Cartao")
        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@Cd_TipoCartao", SqlDbType.Int, 10, "Cd_TipoCartao")

        With CartaoBO
            If .CdCartao <> 0 Then
                Comando.Parameters("@Cd_Cartao").Value = .CdCartao
            Else
                Comando.Parameters("@Cd_Cartao").Value = Convert.DBNull
            End If

            If .CdPessoaUsuaria <> 0 Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .CdTipoCartao <> 0 Then
                Comando.Parameters("@Cd_TipoCartao").Value = .CdTipoCartao
            Else
                Comando.Parameters("@Cd_TipoCartao").Value = Convert.DBNull
            End If

        End With
        Try
            ' returnVal starts as False, the Boolean default, and is set only here, so any nonzero
            ' value leaves it False.
            If Comando.ExecuteScalar = 0 Then
                returnVal = True
            End If

            Return returnVal

        Catch SQLEx As SqlClient.SqlException
            Throw (New BriviLio.Valor.ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Comando, SQLEx), SQLEx))

        Catch ex As Exception
            Throw ex

        End Try
    End Function

    ''' <summary>
    ''' Builds the insert command from _consultarSQLInsert with its nine parameters declared but
    ''' given no values; _incluir fills each one before executing. conexao is typed as DbConnection
    ''' but handed to SqlCommand, so it must actually be a SqlConnection or the conversion fails.
    ''' </summary>
    Private Shared Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim SQLQuery As String = CartaoDALSQL._consultarSQLInsert()
        Dim Comando As New SqlClient.SqlCommand(SQLQuery, conexao)

        With Comando
            'Parametros do Insert
            .Parameters.Add("@Cd_Cartao", SqlDbType.Int, 10, "Cd_Cartao")
            .Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
            ' SqlClient cuts string values longer than the declared size when sending them. A
            ' CdCnpjCpf longer than 18 characters reaches the database as its first 18, and the
            ' same applies at 25 for CdIEstRg and 40 for NmPessoa.
            .Parameters.Add("@Cd_CnpjCpf", SqlDbType.VarChar, 18, "Cd_CnpjCpf")
            .Parameters.Add("@Cd_IEstRg", SqlDbType.VarChar, 25, "Cd_IEstRg")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_TipoCartao", SqlDbType.Int, 10, "Cd_TipoCartao")
            ' The size 6 has no effect here, since Bit is a fixed-length type.
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_Pessoa", SqlDbType.VarChar, 40, "Nm_Pessoa")
            .Parameters.Add("@No_TipoPessoa", SqlDbType.Int, 10, "No_TipoPessoa")

        End With
        Return Comando

    End Function

    ''' <summary>
    ''' Builds the update command from _consultarSQLUpdate with the same nine names, types and sizes
    ''' as the insert command. _alterar can therefore fill it with the same code as _incluir, and
    ''' the two lists have to stay in step for that code to keep working.
    ''' </summary>
    Private Shared Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim SQLQuery As String = CartaoDALSQL._consultarSQLUpdate()
        Dim Comando As New SqlClient.SqlCommand(SQLQuery, conexao)

        With Comando
            'Parametros do Update
            .Parameters.Add("@Cd_Cartao", SqlDbType.Int, 10, "Cd_Cartao")
            .Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
            .Parameters.Add("@Cd_CnpjCpf", SqlDbType.VarChar, 18, "Cd_CnpjCpf")
            .Parameters.Add("@Cd_IEstRg", SqlDbType.VarChar, 25, "Cd_IEstRg")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_TipoCartao", SqlDbType.Int, 10, "Cd_TipoCartao")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_Pessoa", SqlDbType.VarChar, 40, "Nm_Pessoa")
            .Parameters.Add("@No_TipoPessoa", SqlDbType.Int, 10, "No_TipoPessoa")

        End With

        Return Comando

    End Function

    ''' <summary>
    ''' Builds the delete command from _consultarSQLDelete with the three key parameters declared;
    ''' _excluir assigns their values after this returns.
    ''' </summary>
    Private Shared Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdCartao As System.Int32, ByRef CdPessoaUsuaria As System.Int32, ByRef CdTipoCartao As System.Int32) As System.Data.Common.DbCommand

        Dim SQLQuery As String = CartaoDALSQL._consultarSQLDelete()
        Dim Comando As New SqlClient.SqlCommand(SQLQuery, conexao)

        With Comando
            'Cram os parâmetros do comando de delete
            .Parameters.Add("@Cd_Cartao", SqlDbType.Int, 10, "Cd_Cartao")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_TipoCartao", SqlDbType.Int, 10, "Cd_TipoCartao")

        End With

        Return Comando

    End Function


    ''' <summary>
    ''' Builds the command for _atualizarCheckSumDeRegistroPAF with the three key parameters and no
    ''' values; that method assigns every one of them before execution.
    ''' </summary>
    Private Shared Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim SQLQuery As String = CartaoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        Dim Comando As New SqlClient.SqlCommand(SQLQuery, conexao)

        Comando.Parameters.Add("@Cd_Cartao", SqlDbType.Int, 10, "Cd_Cartao")
        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@Cd_TipoCartao", SqlDbType.Int, 10, "Cd_TipoCartao")


        Return Comando
    End Function

    ''' <summary>
    ''' Builds the parameterless command that _atualizarCheckSumDeTabelaPAF executes.
    ''' </summary>
    Private Shared Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim SQLQuery As String = CartaoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        Dim Comando As New SqlClient.SqlCommand(SQLQuery, conexao)

        Return Comando
    End Function
End Class
