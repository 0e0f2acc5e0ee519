' Data access for EDI import layouts on SQL Server, keyed by the pair of card administrator and
' layout number. Each Friend method takes its SQL text from LeiauteImportacaoEDIDALSQL, binds
' values as SqlCommand parameters on the connection held by BancoDeDados, and runs the statement.
' Reads return an open DbDataReader or a scalar; insert, update and delete run as non-queries
' through commands prepared by the private builders at the end. A zero integer or an unset date
' means "not given": filters skip that parameter and writes send DBNull. Every SqlException is
' rethrown as ExecuteSqlException, whose message merges the command and its parameters with the
' SQL error.
Imports BriviLio.Valor.Comum.Conversor
Imports BriviLio.Valor.Comum

''' <summary>
''' Holds no state. Every method uses the connection passed in through BancoDeDados, and none opens
''' or closes it, so the connection must already be open when any of them is called.
''' </summary>
Public Class LeiauteImportacaoEDIDALSqlServer


    ''' <summary>
    ''' Lists layouts filtered by any mix of administrator, layout number and start date. The
    ''' default #12:00:00 AM# is the same value as Nothing for a DateTime, so leaving
    ''' DtInicioUtilizacao out drops that filter.
    ''' </summary>
    Friend Function _consultar(ByRef BDados As BancoDeDados _
                                 , Optional ByVal IdAdministradoraCartao As Integer = 0 _
                                 , Optional ByVal NoLeiauteImportacaoEDI As Integer = 0 _
                                 , Optional ByVal DtInicioUtilizacao As DateTime = #12:00:00 AM# _
                                 ) _
                                As Common.DbDataReader
        Dim SQLComando As String
        ' The SQL text is built from the same three values, so it must reference only the
        ' placeholders the checks below add. A placeholder with no matching parameter makes SQL
        ' Server raise an error, which then surfaces as ExecuteSqlException.
        SQLComando = LeiauteImportacaoEDIDALSQL._consultarSQLSelect( _
                                      IdAdministradoraCartao _
                                    , NoLeiauteImportacaoEDI _
                                    , DtInicioUtilizacao _
                                    )

        '------> Gera o comando
        Dim Comando As New SqlClient.SqlCommand(SQLComando, BDados.Conexao)

        '------> Cria parametros
        If IdAdministradoraCartao <> 0 Then
            ' Example: with IdAdministradoraCartao = 5 and the other arguments left at their
            ' defaults, only @IdAdministradoraCartao is added.
            With Comando
                .Parameters.Add(("@IdAdministradoraCartao"), SqlDbType.Int)
                .Parameters.Item(("@IdAdministradoraCartao")).Value = IdAdministradoraCartao
            End With
        End If
        If NoLeiauteImportacaoEDI <> 0 Then
            With Comando
                .Parameters.Add(("@NoLeiauteImportacaoEDI"), SqlDbType.Int)
                .Parameters.Item(("@NoLeiauteImportacaoEDI")).Value = NoLeiauteImportacaoEDI
            End With
        End If
        If DtInicioUtilizacao <> Nothing Then
            With Comando
                .Parameters.Add(("@DtInicioUtilizacao"), SqlDbType.DateTime)
                .Parameters.Item(("@DtInicioUtilizacao")).Value = DtInicioUtilizacao
            End With
        End If

        ' The reader is returned still open. Unless the connection allows multiple active result
        ' sets, the caller must close it before running another command on the same connection.
        Try
            '------> Executa o comando
            Dim dtrComando As Common.DbDataReader = Comando.ExecuteReader()

            '------> Retorno dos dados
            Return dtrComando

        Catch ex1 As SqlClient.SqlException
            ' The SqlException is kept as the inner exception, and the statement text and
            ' parameter values are merged into the message. Callers therefore catch a single
            ' exception type for any SQL failure.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex1), ex1)
        Catch ex2 As Exception
            Throw ex2
        End Try

    End Function

    ''' <summary>
    ''' Reads the layout for one administrator and layout number pair; although both arguments are
    ''' ByRef, neither is changed. As in _consultar, a zero in either argument leaves its parameter
    ''' out.
    ''' </summary>
    Friend Function _obter(ByRef BDados As BancoDeDados _
                                , ByRef IdAdministradoraCartao As Integer _
                                , ByRef NoLeiauteImportacaoEDI As Integer _
                                ) _
                                As Common.DbDataReader
        Dim SQLComando As String
        SQLComando = LeiauteImportacaoEDIDALSQL._obterSQLSelect( _
                                      IdAdministradoraCartao _
                                    , NoLeiauteImportacaoEDI _
                                    )

        '------> Gera o comando
        Dim Comando As New SqlClient.SqlCommand(SQLComando, BDados.Conexao)

        '------> Cria parametros
        If IdAdministradoraCartao <> 0 Then
            With Comando
                .Parameters.Add(("@IdAdministradoraCartao"), SqlDbType.Int)
                .Parameters.Item(("@IdAdministradoraCartao")).Value = IdAdministradoraCartao
            End With
        End If
        If NoLeiauteImportacaoEDI <> 0 Then
            With Comando
                .Parameters.Add(("@NoLeiauteImportacaoEDI"), SqlDbType.Int)
                .Parameters.Item(("@NoLeiauteImportacaoEDI")).Value = NoLeiauteImportacaoEDI
            End With
        End If

        ' As with _consultar, the open reader belongs to the caller, who must close it.
        Try
            '------> Executa o comando
            Dim dtrComando As Common.DbDataReader = Comando.ExecuteReader()

            '------> Retorno dos dados
            Return dtrComando

        Catch ex1 As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex1), ex1)
        Catch ex2 As Exception
            Throw ex2
        End Try

    End Function

    ''' <summary>
    ''' Inserts one layout taken from the business object. The builder has already declared all four
    ''' parameters, so here each only needs a value.
    ''' </summary>
    Friend Sub _incluir(ByRef BDados As BancoDeDados, ByRef LeiauteImportacaoEDIBO As LeiauteImportacaoEDIBO)
        Dim Comando As Common.DbCommand
        Comando = _consultarComandoIncluir(BDados.Conexao)

        '------> Atribui valores aos paramentros
        With LeiauteImportacaoEDIBO
            ' Zero means unset and is stored as NULL; for example, NoLeiauteImportacaoEDI = 0
            ' sends DBNull rather than 0.
            If .IdAdministradoraCartao <> 0 Then
                Comando.Parameters.Item(("@IdAdministradoraCartao")).Value = .IdAdministradoraCartao
            Else
                Comando.Parameters.Item(("@IdAdministradoraCartao")).Value = Convert.DBNull
            End If
            If .NoLeiauteImportacaoEDI <> 0 Then
                Comando.Parameters.Item(("@NoLeiauteImportacaoEDI")).Value = .NoLeiauteImportacaoEDI
            Else
                Comando.Parameters.Item(("@NoLeiauteImportacaoEDI")).Value = Convert.DBNull
            End If
            ' Unlike the other fields, a missing description is sent as an empty string, not as
            ' NULL.
            If .DsLeiauteImportacaoEDI IsNot Nothing Then
                Comando.Parameters.Item(("@DsLeiauteImportacaoEDI")).Value = .DsLeiauteImportacaoEDI
            Else
                Comando.Parameters.Item(("@DsLeiauteImportacaoEDI")).Value = String.Empty
            End If
            ' A date equal to Nothing (DateTime.MinValue) becomes NULL; any other date is sent
            ' unchanged.
            If .DtInicioUtilizacao <> Nothing Then
                Comando.Parameters.Item(("@DtInicioUtilizacao")).Value = .DtInicioUtilizacao
            Else
                Comando.Parameters.Item(("@DtInicioUtilizacao")).Value = Convert.DBNull
            End If
        End With

        Try
            '------> Executa o comando
            Comando.ExecuteNonQuery()

        Catch ex1 As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex1), ex1)
        Catch ex2 As Exception
            Throw ex2
        End Try

    End Sub

    ''' <summary>
    ''' Uses the same value mapping as _incluir but runs the update statement. The row count from
    ''' ExecuteNonQuery is discarded, so an update that matches no row finishes without any error.
    ''' </summary>
    Friend Sub _alterar(ByRef BDados As BancoDeDados, ByRef LeiauteImportacaoEDIBO As LeiauteImportacaoEDIBO)
        Dim Comando As Common.DbCommand
        Comando = _consultarComandoAtualizar(BDados.Conexao)

        '------> Atribui valores aos paramentros
        With LeiauteImportacaoEDIBO
            If .IdAdministradoraCartao <> 0 Then
                Comando.Parameters.Item(("@IdAdministradoraCartao")).Value = .IdAdministradoraCartao
            Else
                Comando.Parameters.Item(("@IdAdministradoraCartao")).Value = Convert.DBNull
            End If
            If .NoLeiauteImportacaoEDI <> 0 Then
                Comando.Parameters.Item(("@NoLeiauteImportacaoEDI")).Value = .NoLeiauteImportacaoEDI
            Else
                Comando.Parameters.Item(("@NoLeiauteImportacaoEDI")).Value = Convert.DBNull
            End If
            If .DsLeiauteImportacaoEDI IsNot Nothing Then
                Comando.Parameters.Item(("@DsLeiauteImportacaoEDI")).Value = .DsLeiauteImportacaoEDI
            Else
                Comando.Parameters.Item(("@DsLeiauteImportacaoEDI")).Value = String.Empty
            End If
            If .DtInicioUtilizacao <> Nothing Then
                Comando.Parameters.Item(("@DtInicioUtilizacao")).Value = .DtInicioUtilizacao
            Else
                Comando.Parameters.Item(("@DtInicioUtilizacao")).Value = Convert.DBNull
            End If
        End With

        Try
            '------> Executa o comando
            Comando.ExecuteNonQuery()

        Catch ex1 As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex1), ex1)
        Catch ex2 As Exception
            Throw ex2
        End Try

    End Sub

    ''' <summary>
    ''' Deletes by key. Unlike the insert and update paths, a zero key is sent as 0 rather than
    ''' NULL.
    ''' </summary>
    Friend Sub _excluir(ByRef BDados As BancoDeDados _
                            , ByRef IdAdministradoraCartao As Integer _
                            , ByRef NoLeiauteImportacaoEDI As Integer _
                            )
        Dim Comando As Common.DbCommand
        Comando = _consultarComandoExcluir(BDados.Conexao _
                                            , IdAdministradoraCartao _
                                            , NoLeiauteImportacaoEDI _
                                            )

        '------> Atribui valores aos paramentros
        Comando.Parameters.Item(("@IdAdministradoraCartao")).Value = IdAdministradoraCartao
        Comando.Parameters.Item(("@NoLeiauteImportacaoEDI")).Value = NoLeiauteImportacaoEDI

        Try
            '------> Executa o comando
            Comando.ExecuteNonQuery()

        Catch ex1 As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex1), ex1)
        Catch ex2 As Exception
            Throw ex2
        End Try

    End Sub

    ''' <summary>
    ''' Runs a scalar query for the key pair and counts any non-empty result as an existing row.
    ''' </summary>
    Friend Function _existe(ByRef BDados As BancoDeDados _
                                  , ByRef IdAdministradoraCartao As Integer _
                                  , ByRef NoLeiauteImportacaoEDI As Integer _
                                  ) As Boolean
        Dim SQLComando As String
        SQLComando = LeiauteImportacaoEDIDALSQL._existeSQLSelect( _
                                      IdAdministradoraCartao _
                                    , NoLeiauteImportacaoEDI _
                                    )

        '------> Gera o comando
        Dim Comando As New SqlClient.SqlCommand(SQLComando, BDados.Conexao)

        '------> Cria parametros
        If IdAdministradoraCartao <> 0 Then
            With Comando
                .Parameters.Add(("@IdAdministradoraCartao"), SqlDbType.Int)
                .Parameters.Item(("@IdAdministradoraCartao")).Value = IdAdministradoraCartao
            End With
        End If
        If NoLeiauteImportacaoEDI <> 0 Then
            With Comando
                .Parameters.Add(("@NoLeiauteImportacaoEDI"), SqlDbType.Int)
                .Parameters.Item(("@NoLeiauteImportacaoEDI")).Value = NoLeiauteImportacaoEDI
            End With
        End If

        Try
            '------> Executa o comando
            Dim ValorRetorno As String
            ' The scalar is converted to String. When no row matches, ExecuteScalar returns
            ' Nothing, and in Visual Basic Nothing compares equal to String.Empty, so the method
            ' returns False.
            ValorRetorno = Comando.ExecuteScalar

            '------> Retorno dos dados
            If ValorRetorno <> String.Empty Then Return True
            Return False

        Catch ex1 As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex1), ex1)
        Catch ex2 As Exception
            Throw ex2
        End Try

    End Function

    ''' <summary>
    ''' Returns the identifier query's scalar as an Integer. If no row comes back, Nothing converts
    ''' to 0.
    ''' </summary>
    Friend Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
        Dim SQLComando As String
        SQLComando = LeiauteImportacaoEDIDALSQL._consultarSQLSelectIdentificador()

        '------> Gera o comando
        Dim Comando As New SqlClient.SqlCommand(SQLComando, BDados.Conexao)

        Try
            '------> Executa o comando
            Dim ValorRetorno As Integer
            ValorRetorno = Comando.ExecuteScalar

            '------> Retorno dos dados
            Return ValorRetorno

        Catch ex1 As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex1), ex1)
        Catch ex2 As Exception
            Throw ex2
        End Try

    End Function

    ''' <summary>
    ''' Returns the stored checksum for one key pair, with zero keys handled as in _obter.
    ''' </summary>
    Friend Function _obterNoCheckSum(ByRef BDados As BancoDeDados _
                               , ByRef IdAdministradoraCartao As Integer _
                               , ByRef NoLeiauteImportacaoEDI As Integer _
                               ) As Integer
        Dim SQLComando As String
        SQLComando = LeiauteImportacaoEDIDALSQL._obterNoCheckSumSQLSelect( _
                                      IdAdministradoraCartao _
                                    , NoLeiauteImportacaoEDI _
                                    )

        '------> Gera o comando
        Dim Comando As New SqlClient.SqlCommand(SQLComando, BDados.Conexao)

        '------> Cria parametros
        If IdAdministradoraCartao <> 0 Then
            With Comando
                .Parameters.Add(("@IdAdministradoraCartao"), SqlDbType.Int)
                .Parameters.Item(("@IdAdministradoraCartao")).Value = IdAdministradoraCartao
            End With
        End If
        If NoLeiauteImportacaoEDI <> 0 Then
            With Comando
                .Parameters.Add(("@NoLeiauteImportacaoEDI"), SqlDbType.Int)
                .Parameters.Item(("@NoLeiauteImportacaoEDI")).Value = NoLeiauteImportacaoEDI
            End With
        End If

        ' The query runs twice: once to test the result for DBNull and once more to read it. The
        ' returned value therefore comes from the second run.
        Try
            '------> Executa o comando
            If IsDBNull(Comando.ExecuteScalar()) Then
                ' Nothing as an Integer is 0, so a NULL checksum reaches the caller as 0 and
                ' cannot be told apart from a stored 0.
                Return Nothing
            Else
                Dim ValorRetorno As Integer
                ValorRetorno = Comando.ExecuteScalar

                '------> Retorno dos dados
                Return ValorRetorno
            End If

        Catch ex1 As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex1), ex1)
        Catch ex2 As Exception
            Throw ex2
        End Try

    End Function

    ''' <summary>
    ''' Prepares the insert command with all four parameters declared and no values set; _incluir
    ''' fills them in. The source column names only take effect if the command is used with a data
    ''' adapter.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim SQLComando As String
        SQLComando = LeiauteImportacaoEDIDALSQL._consultarSQLInsert()

        '------> Gera o comando
        Dim Comando As New SqlClient.SqlCommand(SQLComando, conexao)

        '------> Cria parametros
        Comando.Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int, 10, "IdAdministradoraCartao")
        Comando.Parameters.Add("@NoLeiauteImportacaoEDI", SqlDbType.Int, 10, "NoLeiauteImportacaoEDI")
        ' The VarChar parameter is sized 20, so a longer description is cut to 20 characters when
        ' sent. For the fixed-size Int and DateTime parameters, the size argument has no effect.
        Comando.Parameters.Add("@DsLeiauteImportacaoEDI", SqlDbType.VarChar, 20, "DsLeiauteImportacaoEDI")
        Comando.Parameters.Add("@DtInicioUtilizacao", SqlDbType.DateTime, 10, "DtInicioUtilizacao")

        Return Comando

    End Function

    ''' <summary>
    ''' Declares the same four parameters as the insert builder, which lets _alterar reuse the
    ''' insert value mapping. Both parameter lists must stay in step with the SQL texts they serve.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim SQLComando As String
        SQLComando = LeiauteImportacaoEDIDALSQL._consultarSQLUpdate()

        '------> Gera o comando
        Dim Comando As New SqlClient.SqlCommand(SQLComando, conexao)

        '------> Cria parametros
        Comando.Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int, 10, "IdAdministradoraCartao")
        Comando.Parameters.Add("@NoLeiauteImportacaoEDI", SqlDbType.Int, 10, "NoLeiauteImportacaoEDI")
        Comando.Parameters.Add("@DsLeiauteImportacaoEDI", SqlDbType.VarChar, 20, "DsLeiauteImportacaoEDI")
        Comando.Parameters.Add("@DtInicioUtilizacao", SqlDbType.DateTime, 10, "DtInicioUtilizacao")

        Return Comando

    End Function

    ''' <summary>
    ''' Builds the delete command with only the two key parameters declared; _excluir assigns their
    ''' values.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection _
                                                    , ByRef IdAdministradoraCartao As Integer _
                                                    , ByRef NoLeiauteImportacaoEDI As Integer _
                                                    ) As Common.DbCommand
        Dim SQLComando As String
        SQLComando = LeiauteImportacaoEDIDALSQL._consultarSQLDelete()

        '------> Gera o comando
        Dim Comando As New SqlClient.SqlCommand(SQLComando, conexao)

        '------> Cria parametros
        Comando.Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int, 10, "IdAdministradoraCartao")
        Comando.Parameters.Add("@NoLeiauteImportacaoEDI", SqlDbType.Int, 10, "NoLeiauteImportacaoEDI")

        Return Comando

    End Function

End Class
