Public Class BaixaRecebivelCartaoDALSqlServer
    Implements IBaixaRecebivelCartaoDAL

    ''' <summary>
    ''' Returns an open reader over the rows the select text picks. Zero, the default of both
    ''' Integer options, means no parameter is bound for that key. The caller owns the reader and
    ''' must close it, because an open reader blocks other commands on the same SqlConnection unless
    ''' multiple active result sets are enabled.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdBaixaRecebivelCartao As Integer = Nothing, Optional CdPessoaUsuaria As Integer = Nothing) As Common.DbDataReader Implements IBaixaRecebivelCartaoDAL._consultar

        ' The builder receives the same two keys, so the placeholders in its text must line up
        ' with the parameters bound below. A placeholder with no matching parameter makes SQL
        ' Server reject the command.
        Dim SQLString As String = BaixaRecebivelCartaoDALSQL._consultarSQLSelect(CdBaixaRecebivelCartao, CdPessoaUsuaria)

        Dim comm As New SqlClient.SqlCommand(SQLString, BDados.Conexao)
        With comm
            ' Select parameters are named without underscores, unlike the insert, update and
            ' delete commands, so edits to the SQL builders must keep each style. For example,
            ' CdBaixaRecebivelCartao = 0 and CdPessoaUsuaria = 7 bind only @CdPessoaUsuaria.
            If CdBaixaRecebivelCartao <> 0 Then
                .Parameters.Add("@CdBaixaRecebivelCartao", SqlDbType.Int)
                .Parameters("@CdBaixaRecebivelCartao").Value = CdBaixaRecebivelCartao
            End If
            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If
            Try
                Return .ExecuteReader
            Catch ex As SqlClient.SqlException
                ' The message comes from MergeSqlEParametro applied to the failing command and the
                ' exception. The SqlException stays as the inner exception, so callers can still
                ' read its error numbers.
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comm, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Function

    ''' <summary>
    ''' Uses the same zero-skips-parameter binding as _consultar, but both keys are required
    ''' arguments and the text comes from _obterSQLSelect. The reader is likewise returned open for
    ''' the caller to close.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdBaixaRecebivelCartao As Integer, ByRef CdPessoaUsuaria As Integer) As Common.DbDataReader Implements IBaixaRecebivelCartaoDAL._obter

        Dim SQLString As String = BaixaRecebivelCartaoDALSQL._obterSQLSelect(CdBaixaRecebivelCartao, CdPessoaUsuaria)

        Dim comm As New SqlClient.SqlCommand(SQLString, BDados.Conexao)
        With comm
            If CdBaixaRecebivelCartao <> 0 Then
                .Parameters.Add("@CdBaixaRecebivelCartao", SqlDbType.Int)
                .Parameters("@CdBaixaRecebivelCartao").Value = CdBaixaRecebivelCartao
            End If
            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If
            Try
                Return .ExecuteReader
            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comm, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Function

    ''' <summary>
    ''' Inserts one row from the business object. The command arrives with all eleven parameters
    ''' already declared, so each branch below only assigns a value, and every parameter has a value
    ''' before execution.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef baixarecebivelcartaoBO As BaixaRecebivelCartaoBO) Implements IBaixaRecebivelCartaoDAL._incluir
        Dim comm As Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With baixarecebivelcartaoBO
            ' Comparing with Nothing tests against the default of the property's type, so a
            ' numeric key of 0 or a default Date is stored as NULL. For example, a
            ' CdRecebivelCartao of 0 becomes NULL, while 15 is stored as 15.
            If .CdBaixaRecebivelCartao <> Nothing Then
                comm.Parameters("@Cd_BaixaRecebivelCartao").Value = .CdBaixaRecebivelCartao
            Else
                comm.Parameters("@Cd_BaixaRecebivelCartao").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> Nothing Then
                comm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdRecebivelCartao <> Nothing Then
                comm.Parameters("@Cd_RecebivelCartao").Value = .CdRecebivelCartao
            Else
                comm.Parameters("@Cd_RecebivelCartao").Value = Convert.DBNull
            End If
            If .DtRecebimento <> Nothing Then
                comm.Parameters("@Dt_Recebimento").Value = .DtRecebimento
            Else
                comm.Parameters("@Dt_Recebimento").Value = Convert.DBNull
            End If
            ' From here on, only a DBNull value turns into NULL, and ordinary defaults pass
            ' through. For example, a False IcAtualizar is written as bit 0, and a VlDesconto of 0
            ' is written as 0, not NULL.
            If Not IsDBNull(.IcAtualizar) Then
                comm.Parameters("@Ic_Atualizar").Value = .IcAtualizar
            Else
                comm.Parameters("@Ic_Atualizar").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                comm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comm.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoBaixaRecebivelCartao) Then
                comm.Parameters("@No_TipoBaixaRecebivelCartao").Value = .NoTipoBaixaRecebivelCartao
            Else
                comm.Parameters("@No_TipoBaixaRecebivelCartao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlAjuste) Then
                comm.Parameters("@Vl_Ajuste").Value = .VlAjuste
            Else
                comm.Parameters("@Vl_Ajuste").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlDesconto) Then
                comm.Parameters("@Vl_Desconto").Value = .VlDesconto
            Else
                comm.Parameters("@Vl_Desconto").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlJurosAntecipacao) Then
                comm.Parameters("@Vl_JurosAntecipacao").Value = .VlJurosAntecipacao
            Else
                comm.Parameters("@Vl_JurosAntecipacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlRecebido) Then
                comm.Parameters("@Vl_Recebido").Value = .VlRecebido
            Else
                comm.Parameters("@Vl_Recebido").Value = Convert.DBNull
            End If

            ' The command gets neither an open call nor a transaction here, so BDados.Conexao must
            ' already be open when _incluir is called.
            Try
                comm.ExecuteNonQuery()
            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comm, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Updates from the same business object using the same value mapping as _incluir, so a zero
    ''' key is sent as NULL. Which columns the statement matches on is fixed by the text from
    ''' _consultarSQLUpdate.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef baixarecebivelcartaoBO As BaixaRecebivelCartaoBO) Implements IBaixaRecebivelCartaoDAL._alterar
        Dim comm As Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With baixarecebivelcartaoBO
            If .CdBaixaRecebivelCartao <> Nothing Then
                comm.Parameters("@Cd_BaixaRecebivelCartao").Value = .CdBaixaRecebivelCartao
            Else
                comm.Parameters("@Cd_BaixaRecebivelCartao").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> Nothing Then
                comm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdRecebivelCartao <> Nothing Then
                comm.Parameters("@Cd_RecebivelCartao").Value = .CdRecebivelCartao
            Else
                comm.Parameters("@Cd_RecebivelCartao").Value = Convert.DBNull
            End If
            If .DtRecebimento <> Nothing Then
                comm.Parameters("@Dt_Recebimento").Value = .DtRecebimento
            Else
                comm.Parameters("@Dt_Recebimento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcAtualizar) Then
                comm.Parameters("@Ic_Atualizar").Value = .IcAtualizar
            Else
                comm.Parameters("@Ic_Atualizar").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                comm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comm.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoBaixaRecebivelCartao) Then
                comm.Parameters("@No_TipoBaixaRecebivelCartao").Value = .NoTipoBaixaRecebivelCartao
            Else
                comm.Parameters("@No_TipoBaixaRecebivelCartao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlAjuste) Then
                comm.Parameters("@Vl_Ajuste").Value = .VlAjuste
            Else
                comm.Parameters("@Vl_Ajuste").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlDesconto) Then
                comm.Parameters("@Vl_Desconto").Value = .VlDesconto
            Else
                comm.Parameters("@Vl_Desconto").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlJurosAntecipacao) Then
                comm.Parameters("@Vl_JurosAntecipacao").Value = .VlJurosAntecipacao
            Else
                comm.Parameters("@Vl_JurosAntecipacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlRecebido) Then
                comm.Parameters("@Vl_Recebido").Value = .VlRecebido
            Else
                comm.Parameters("@Vl_Recebido").Value = Convert.DBNull
            End If

            ' A failure here surfaces as ExecuteSqlException in the same way as in the insert,
            ' with nothing rolled back by this method.
            Try
                comm.ExecuteNonQuery()
            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comm, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Deletes by the two keys. Unlike _incluir and _alterar, the keys are assigned directly, so a
    ''' zero key is sent as 0 rather than NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdBaixaRecebivelCartao As Integer, ByRef CdPessoaUsuaria As Integer) Implements IBaixaRecebivelCartaoDAL._excluir
        ' The returned command has both parameters declared but no values; the two assignments
        ' below supply them before execution.
        Dim comm As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdBaixaRecebivelCartao, CdPessoaUsuaria)
        With comm
            .Parameters("@Cd_BaixaRecebivelCartao").Value = CdBaixaRecebivelCartao
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            Try
                .ExecuteNonQuery()
            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comm, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Reports whether the scalar query returns non-empty text. ExecuteScalar yields the first
    ''' column of the first row, or Nothing when there are no rows.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdBaixaRecebivelCartao As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IBaixaRecebivelCartaoDAL._existe
        Dim SQLString As String = BaixaRecebivelCartaoDALSQL._existeSQLSelect(CdBaixaRecebivelCartao, CdPessoaUsuaria)
        Dim comm As New SqlClient.SqlCommand(SQLString, BDados.Conexao)
        With comm
            If CdBaixaRecebivelCartao <> 0 Then
                .Parameters.Add("@CdBaixaRecebivelCartao", SqlDbType.Int)
                .Parameters("@CdBaixaRecebivelCartao").Value = CdBaixaRecebivelCartao
            End If
            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If
            Try
                ' Assigning the scalar to a String relies on implicit conversion. In VB, Nothing
                ' compares equal to String.Empty, so no rows gives False, while a returned 12
                ' becomes "12" and gives True.
                Dim ret As String = .ExecuteScalar
                If ret <> String.Empty Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comm, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Function

    ''' <summary>
    ''' Returns the first column of the first row of the identifier query, converted implicitly to
    ''' Integer. No rows gives Nothing, which converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IBaixaRecebivelCartaoDAL._consultarIdentificador
        Dim SQLString As String = BaixaRecebivelCartaoDALSQL._consultarSQLSelectIdentificador()

        Dim comm As New SqlClient.SqlCommand(SQLString, BDados.Conexao)
        With comm
            Try
                Return .ExecuteScalar
            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comm, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Function

    ''' <summary>
    ''' Binds the keys as _consultar does and returns the checksum scalar as an Integer, mapping
    ''' DBNull to 0.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdBaixaRecebivelCartao As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements IBaixaRecebivelCartaoDAL._obterNoCheckSum
        Dim SQLString As String = BaixaRecebivelCartaoDALSQL._obterNoCheckSumSQLSelect(CdBaixaRecebivelCartao, CdPessoaUsuaria)
        Dim comm As New SqlClient.SqlCommand(SQLString, BDados.Conexao)
        With comm
            If CdBaixaRecebivelCartao <> 0 Then
                .Parameters.Add("@CdBaixaRecebivelCartao", SqlDbType.Int)
                .Parameters("@CdBaixaRecebivelCartao").Value = CdBaixaRecebivelCartao
            End If
            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If
            Try
                ' ExecuteScalar runs twice here, once for the DBNull test and again for the value
                ' returned, so each call sends the query to the server two times. No rows yields
                ' Nothing rather than DBNull; that passes the test and converts to 0 on return.
                If IsDBNull(.ExecuteScalar) Then
                    Return 0
                Else
                    Return .ExecuteScalar
                End If
            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comm, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Function

    ''' <summary>
    ''' Builds the insert command with its eleven parameters declared and no values. The names must
    ''' match exactly the names _incluir looks up, because looking up a name that is not in the
    ''' collection throws.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim SQLString As String = BaixaRecebivelCartaoDALSQL._consultarSQLInsert()
        Dim comm As New SqlClient.SqlCommand(SQLString, conexao)
        With comm
            ' The last argument maps each parameter to a source column, which only a data adapter
            ' would use; here values are assigned by hand. SqlClient ignores the size for
            ' fixed-length types such as Int, Bit and Date.
            .Parameters.Add("@Cd_BaixaRecebivelCartao", SqlDbType.Int, 10, "Cd_BaixaRecebivelCartao")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_RecebivelCartao", SqlDbType.Int, 10, "Cd_RecebivelCartao")
            .Parameters.Add("@Dt_Recebimento", SqlDbType.[Date], 10, "Dt_Recebimento")
            .Parameters.Add("@Ic_Atualizar", SqlDbType.Bit, 6, "Ic_Atualizar")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_TipoBaixaRecebivelCartao", SqlDbType.Int, 10, "No_TipoBaixaRecebivelCartao")
            ' Precision and scale are not set on the Decimal parameters, so SqlClient derives them
            ' from each assigned value.
            .Parameters.Add("@Vl_Ajuste", SqlDbType.[Decimal], 15, "Vl_Ajuste")
            .Parameters.Add("@Vl_Desconto", SqlDbType.[Decimal], 15, "Vl_Desconto")
            .Parameters.Add("@Vl_JurosAntecipacao", SqlDbType.[Decimal], 15, "Vl_JurosAntecipacao")
            .Parameters.Add("@Vl_Recebido", SqlDbType.[Decimal], 15, "Vl_Recebido")
        End With
        Return comm
    End Function

    ''' <summary>
    ''' Builds the update command with the same eleven names and types as the insert command, so
    ''' _alterar fills it with the same lookups. Any parameter added to the update text must also be
    ''' declared here.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim SQLString As String = BaixaRecebivelCartaoDALSQL._consultarSQLUpdate()
        Dim comm As New SqlClient.SqlCommand(SQLString, conexao)
        With comm
            .Parameters.Add("@Cd_BaixaRecebivelCartao", SqlDbType.Int, 10, "Cd_BaixaRecebivelCartao")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_RecebivelCartao", SqlDbType.Int, 10, "Cd_RecebivelCartao")
            .Parameters.Add("@Dt_Recebimento", SqlDbType.[Date], 10, "Dt_Recebimento")
            .Parameters.Add("@Ic_Atualizar", SqlDbType.Bit, 6, "Ic_Atualizar")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_TipoBaixaRecebivelCartao", SqlDbType.Int, 10, "No_TipoBaixaRecebivelCartao")
            .Parameters.Add("@Vl_Ajuste", SqlDbType.[Decimal], 15, "Vl_Ajuste")
            .Parameters.Add("@Vl_Desconto", SqlDbType.[Decimal], 15, "Vl_Desconto")
            .Parameters.Add("@Vl_JurosAntecipacao", SqlDbType.[Decimal], 15, "Vl_JurosAntecipacao")
            .Parameters.Add("@Vl_Recebido", SqlDbType.[Decimal], 15, "Vl_Recebido")
        End With
        Return comm
    End Function

    ''' <summary>
    ''' Builds the delete command with only the two key parameters. Their values are assigned by
    ''' _excluir after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdBaixaRecebivelCartao As Integer, ByRef CdPessoaUsuaria As Integer) As Common.DbCommand
        Dim SQLString As String = BaixaRecebivelCartaoDALSQL._consultarSQLDelete()
        Dim comm As New SqlClient.SqlCommand(SQLString, conexao)
        With comm
            .Parameters.Add("@Cd_BaixaRecebivelCartao", SqlDbType.Int, 10, "Cd_BaixaRecebivelCartao")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        End With
        Return comm
    End Function

End Class
