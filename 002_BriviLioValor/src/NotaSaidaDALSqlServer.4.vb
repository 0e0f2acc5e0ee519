' Runs the SQL Server side of outgoing-invoice data access. Each method takes the open connection
' from BancoDeDados and casts it to SqlConnection, so any other connection type raises
' InvalidCastException. It gets SQL text from NotaSaidaDALSQL or a prepared command from a
' companion builder, binds integer keys, and executes it as a non-query, a scalar or a data
' reader. None of these methods keeps state between calls; the connection, and any transaction on
' it, belongs to the caller's BancoDeDados. Each method wraps a SqlException in an
' ExecuteSqlException and lets other exceptions propagate.
Partial Public Class NotaSaidaDALSqlServer
    Implements INotaSaidaDAL

    ''' <summary>
    ''' Deletes the note identified by user, type and number. The command comes ready-made from
    ''' _consultarComandoExcluir with its parameters already declared; Parameters.Item fails if a
    ''' name is missing, so these names must match that builder's.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte,
                         ByRef NoNota As Integer) Implements INotaSaidaDAL._excluir
        Dim oComando As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdTipoNF, NoNota)
        With oComando
            ' Values are assigned here from this call's arguments, so the bound values match them
            ' whatever the builder set.
            .Parameters.Item("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Item("@Cd_TipoNF").Value = CdTipoNF
            .Parameters.Item("@No_Nota").Value = NoNota
            Try
                ' The number of rows deleted is ignored, so deleting a note that does not exist
                ' completes without error.
                .ExecuteNonQuery()
            Catch SqlEx As System.Data.SqlClient.SqlException
                ' The message is built by MergeSqlEParametro from the command and the
                ' SqlException, which stays attached as the inner exception; every method below
                ' follows this pattern.
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(CType(oComando, IDbCommand), SqlEx), SqlEx)
            Catch ex As Exception
                Throw
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Reports whether a note exists by reading the first column of the first row returned for the
    ''' given keys.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte,
                            ByRef NoNota As Integer) As Boolean Implements INotaSaidaDAL._existe
        Dim sSQL As String = NotaSaidaDALSQL._existeSQLSelect(CdPessoaUsuaria, CdTipoNF, NoNota)
        Dim TxRetorno As String
        Dim oComando As New System.Data.SqlClient.SqlCommand(sSQL, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))
        With oComando
            ' A zero key adds no parameter. The SQL builder got the same three values, so the text
            ' it returns must reference only the parameters added here. Example: CdTipoNF = 0
            ' binds only @CdPessoaUsuaria and @NoNota.
            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If
            If CdTipoNF <> 0 Then
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End If
            If NoNota <> 0 Then
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End If
            Try
                ' The scalar is converted to String, so a numeric result such as 1 becomes "1".
                TxRetorno = CType(.ExecuteScalar, String)

                ' Visual Basic's = treats Nothing as equal to String.Empty. An empty first column
                ' and no row at all (ExecuteScalar returns Nothing) both give False; any other
                ' text, such as "1", gives True.
                If TxRetorno = String.Empty Then
                    Return False
                End If
                Return True
            Catch SqlEx As System.Data.SqlClient.SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(CType(oComando, IDbCommand), SqlEx), SqlEx)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Function

    ''' <summary>
    ''' Returns the integer produced by the identifier query for a user and note type; both
    ''' parameters are always bound, even when zero.
    ''' </summary>
    Private Function _consultarIdentificadorNotaSaida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer) As Integer Implements INotaSaidaDAL._consultarIdentificadorNotaSaida
        Dim sSQL As String = NotaSaidaDALSQL._consultarSQLSelectIdentificadorNotaSaida()

        Dim oComando As New System.Data.SqlClient.SqlCommand(sSQL, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))
        With oComando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters("@CdTipoNF").Value = CdTipoNF
            Try
                ' CType turns a missing row (Nothing) into 0. A DBNull result cannot be converted
                ' to Integer and raises InvalidCastException, which the general Catch rethrows.
                Return CType(.ExecuteScalar, Integer)
            Catch SqlEx As System.Data.SqlClient.SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(CType(oComando, IDbCommand), SqlEx), SqlEx)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Function

    ''' <summary>
    ''' Returns the first column of the first row of a parameterless sequence query, converted to
    ''' Integer; no row gives 0.
    ''' </summary>
    Private Function _consultarSequencialNota(ByRef BDados As BancoDeDados) As Integer Implements INotaSaidaDAL._consultarSequencialNota
        Dim Sql As String = NotaSaidaDALSQL._consultarSQLSelectSequencialNota()
        Dim oComando As New System.Data.SqlClient.SqlCommand(Sql, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))
        With oComando
            Try
                Return CType(.ExecuteScalar, Integer)
            Catch SqlEx As System.Data.SqlClient.SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(CType(oComando, IDbCommand), SqlEx), SqlEx)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Function

    Private Function _consultarSequencialNoSenhaChamadaCliente(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) As Integer Implements INotaSaidaDAL._consultarSequencialNoSenhaChamadaCliente
        Dim Sql As String = NotaSaidaDALSQL._consultarSequencialNoSenhaChamadaClienteSQLSelect(CdPessoaUsuaria)

        Dim oComand As New System.Data.SqlClient.SqlCommand(Sql, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))
        With oComand
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            Try
                Return CType(.ExecuteScalar, Integer)
            Catch SqlEx As System.Data.SqlClient.SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(CType(oComand, IDbCommand), SqlEx), SqlEx)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Function

    ''' <summary>
    ''' Returns the stored checksum number of one note, or 0 when the query yields DBNull or no row.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte,
                            ByRef NoNota As Integer) As Integer Implements INotaSaidaDAL._obterNoCheckSum
        Dim sSQL As String = NotaSaidaDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdTipoNF, NoNota)
        Dim oComando As New System.Data.SqlClient.SqlCommand(sSQL, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))
        With oComando
            ' Zero keys are left unbound, as in _existe, so the builder's text must match the
            ' parameters actually added.
            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If
            If CdTipoNF <> 0 Then
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End If
            If NoNota <> 0 Then
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End If
            Try
                ' ExecuteScalar runs twice, each time executing the query on the server. The first
                ' call only tests for DBNull, which maps to 0 because converting DBNull to Integer
                ' would throw; the second supplies the value. A missing row returns Nothing,
                ' passes the test and converts to 0.
                If IsDBNull(.ExecuteScalar) Then Return CType(0, Integer)
                Return CType(.ExecuteScalar, Integer)
            Catch SqlEx As System.Data.SqlClient.SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(CType(oComando, IDbCommand), SqlEx), SqlEx)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Function

    ''' <summary>
    ''' Opens a reader over the observations of a note chosen by type and number; both keys are
    ''' always bound.
    ''' </summary>
    Private Function _obterObservacoes(ByRef BDados As BancoDeDados, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As System.Data.Common.DbDataReader Implements INotaSaidaDAL._obterObservacoes
        Dim sSQL As String = NotaSaidaDALSQL._selectObterObservacoesSQL(CdTipoNF, NoNota)
        Dim oComando As New System.Data.SqlClient.SqlCommand(sSQL, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))
        With oComando
            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters("@CdTipoNF").Value = CdTipoNF
            .Parameters.Add("@NoNota", SqlDbType.Int)
            .Parameters("@NoNota").Value = NoNota
            Try
                ' The reader is returned open on the caller's connection and the command is not
                ' disposed here. The caller must close the reader before that connection can run
                ' another command, unless multiple active result sets are enabled.
                Return .ExecuteReader
            Catch SqlEx As System.Data.SqlClient.SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(CType(oComando, IDbCommand), SqlEx), SqlEx)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Function

    Private Function _obterRelacaoDeCupons(ByRef BDados As BancoDeDados, ByVal NoNota As Integer) As System.Data.Common.DbDataReader Implements INotaSaidaDAL._obterRelacaoDeCupons
        Dim sSQL As String = NotaSaidaDALSQL._selectObterRelacaoDeCuponsSQL()
        Dim oComando As New System.Data.SqlClient.SqlCommand(sSQL, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))
        With oComando
            .Parameters.Add("@NoNota", SqlDbType.Int)
            .Parameters("@NoNota").Value = NoNota
            Try
                Return .ExecuteReader
            Catch SqlEx As System.Data.SqlClient.SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(CType(oComando, IDbCommand), SqlEx), SqlEx)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Function

    ''' <summary>
    ''' Variant of the coupon list that also takes the user. The SQL text comes from a parameterless
    ''' builder and is the same for every call, while a zero user or note number adds no parameter.
    ''' </summary>
    Private Function _obterRelacaoDeCuponsXML(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoNota As Integer) As System.Data.Common.DbDataReader Implements INotaSaidaDAL._obterRelacaoDeCuponsXML
        Dim sSQL As String = NotaSaidaDALSQL._selectObterRelacaoDeCuponsXMLSQL()
        Dim oComando As New System.Data.SqlClient.SqlCommand(sSQL, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        With oComando
            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If
            If NoNota <> 0 Then
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End If
            Try
                Return .ExecuteReader
            Catch SqlEx As System.Data.SqlClient.SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(CType(oComando, IDbCommand), SqlEx), SqlEx)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Function

    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NotaSaidaBO As NotaSaidaBO) Implements INotaSaidaDAL._atualizarCheckSumDeRegistroPAF
        Dim oComando As System.Data.Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With oComando
            ' The inner With targets the business object, so oComando is named explicitly on each
            ' assignment.
            With NotaSaidaBO
                ' Here a zero key is sent as SQL NULL rather than left out, because the prepared
                ' command has a fixed parameter set. Example: a note with CdTipoNF = 0 binds
                ' @Cd_TipoNF to DBNull.
                If .CdPessoaUsuaria <> 0 Then
                    oComando.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    oComando.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If
                If .CdTipoNF <> 0 Then
                    oComando.Parameters.Item("@Cd_TipoNF").Value = .CdTipoNF
                Else
                    oComando.Parameters.Item("@Cd_TipoNF").Value = Convert.DBNull
                End If
                If .NoNota <> 0 Then
                    oComando.Parameters.Item("@No_Nota").Value = .NoNota
                Else
                    oComando.Parameters.Item("@No_Nota").Value = Convert.DBNull
                End If
            End With
            Try
                ' Rows affected are not checked, so a key that matches no record completes
                ' silently.
                .ExecuteNonQuery()
            Catch SqlEx As System.Data.SqlClient.SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(CType(oComando, IDbCommand), SqlEx), SqlEx)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Runs the table-wide PAF checksum update; this method sets no parameters on the prepared
    ''' command.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements INotaSaidaDAL._atualizarCheckSumDeTabelaPAF
        Dim oComando As System.Data.Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        With oComando
            Try
                .ExecuteNonQuery()
            Catch SqlEx As System.Data.SqlClient.SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(CType(oComando, IDbCommand), SqlEx), SqlEx)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Returns True only when the validation query's scalar equals 0, and False for any other
    ''' value.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements INotaSaidaDAL._validarCheckSumDeTabelaPAF
        Dim sSQL As String = NotaSaidaDALSQL._selectValidarCheckSumDeTabelaPAFSQL
        Dim oComando As New System.Data.SqlClient.SqlCommand(sSQL, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))
        Dim fRetorno As Boolean = False
        With oComando
            Try
                ' The Object returned by ExecuteScalar is compared with 0 through late binding.
                If .ExecuteScalar = 0 Then
                    fRetorno = True
                End If
                Return fRetorno
            Catch SqlEx As System.Data.SqlClient.SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(CType(oComando, IDbCommand), SqlEx), SqlEx)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Function

    ''' <summary>
    ''' Checks one note's record checksum, reading the keys from the business object; a scalar of 0
    ''' means valid.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NotaSaidaBO As NotaSaidaBO) As Boolean Implements INotaSaidaDAL._validarCheckSumDeRegistroPAF
        Dim sSQL As String = NotaSaidaDALSQL._selectValidarCheckSumDeRegistroPAFSQL
        Dim oComando As New System.Data.SqlClient.SqlCommand(sSQL, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))
        Dim fRetorno As Boolean
        With NotaSaidaBO
            ' Zero keys are left unbound here, unlike _atualizarCheckSumDeRegistroPAF, which sends
            ' them as NULL under the same parameter names.
            If .CdPessoaUsuaria <> 0 Then
                oComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
                oComando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            End If
            If .CdTipoNF <> 0 Then
                oComando.Parameters.Add("@Cd_TipoNF", SqlDbType.Int)
                oComando.Parameters("@Cd_TipoNF").Value = .CdTipoNF
            End If
            If .NoNota <> 0 Then
                ' The note number is bound as BigInt here, while the other methods bind it as Int;
                ' an Integer value fits either type.
                oComando.Parameters.Add("@No_Nota", SqlDbType.BigInt)
                oComando.Parameters("@No_Nota").Value = .NoNota
            End If
        End With
        With oComando
            Try
                ' fRetorno keeps its default False unless the scalar is 0.
                If .ExecuteScalar = 0 Then
                    fRetorno = True
                End If
                Return fRetorno
            Catch SqlEx As System.Data.SqlClient.SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(CType(oComando, IDbCommand), SqlEx), SqlEx)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Function

    ''' <summary>
    ''' Updates the tax information of one note. The three keys go to the SQL builder and to
    ''' always-bound Int parameters, so a zero is sent as 0, not NULL.
    ''' </summary>
    Private Sub _atualizarInformacaoImpostosNotaSaida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) Implements INotaSaidaDAL._atualizarInformacaoImpostosNotaSaida
        Dim Sql As String = NotaSaidaDALSQL._atualizarInformacaoImpostosNotaSaidaSQL(CdPessoaUsuaria, CdTipoNF, NoNota)
        Dim oComando As New System.Data.SqlClient.SqlCommand(Sql, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        With oComando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters("@CdTipoNF").Value = CdTipoNF

            .Parameters.Add("@NoNota", SqlDbType.Int)
            .Parameters("@NoNota").Value = NoNota

            Try
                .ExecuteNonQuery()
            Catch SqlEx As System.Data.SqlClient.SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(CType(oComando, IDbCommand), SqlEx), SqlEx)
            Catch ex As Exception
                Throw ex
            End Try

        End With

    End Sub

    ''' <summary>
    ''' Updates the PIS/COFINS CST and nature of one note with the same three always-bound keys.
    ''' </summary>
    Private Sub _atualizarCstENaturezaPisCofins(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) Implements INotaSaidaDAL._atualizarCstENaturezaPisCofins
        Dim Sql As String = NotaSaidaDALSQL._atualizarCstENaturezaPisCofinsSQL(CdPessoaUsuaria, CdTipoNF, NoNota)
        Dim oComando As New System.Data.SqlClient.SqlCommand(Sql, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        With oComando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters("@CdTipoNF").Value = CdTipoNF

            .Parameters.Add("@NoNota", SqlDbType.Int)
            .Parameters("@NoNota").Value = NoNota

            Try
                .ExecuteNonQuery()
            Catch SqlEx As System.Data.SqlClient.SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(CType(oComando, IDbCommand), SqlEx), SqlEx)
            Catch ex As Exception
                Throw ex
            End Try

        End With
    End Sub

    ''' <summary>
    ''' Generates the output record of a note. IcCancelada reaches only the SQL builder and is never
    ''' bound, so any effect of the cancelled flag comes from the text the builder returns.
    ''' </summary>
    Private Sub _gerarRegistroDeSaidaDeNotaFiscal(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer, ByVal IcCancelada As Boolean) Implements INotaSaidaDAL._gerarRegistroDeSaidaDeNotaFiscal
        Dim Sql As String = NotaSaidaDALSQL._gerarRegistroDeSaidaDeNotaFiscalSQL(CdPessoaUsuaria, CdTipoNF, NoNota, IcCancelada)
        Dim oComando As New System.Data.SqlClient.SqlCommand(Sql, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        With oComando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters("@CdTipoNF").Value = CdTipoNF

            .Parameters.Add("@NoNota", SqlDbType.Int)
            .Parameters("@NoNota").Value = NoNota

            Try
                .ExecuteNonQuery()
            Catch SqlEx As System.Data.SqlClient.SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(CType(oComando, IDbCommand), SqlEx), SqlEx)
            Catch ex As Exception
                Throw ex
            End Try

        End With
    End Sub

    ''' <summary>
    ''' Recomputes the totals of one note with the same three always-bound keys; nothing is
    ''' returned.
    ''' </summary>
    Private Sub _totalizarNotaSaida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) Implements INotaSaidaDAL._totalizarNotaSaida
        Dim Sql As String = NotaSaidaDALSQL._totalizarNotaSaidaSQL(CdPessoaUsuaria, CdTipoNF, NoNota)
        Dim oComando As New System.Data.SqlClient.SqlCommand(Sql, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        With oComando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters("@CdTipoNF").Value = CdTipoNF

            .Parameters.Add("@NoNota", SqlDbType.Int)
            .Parameters("@NoNota").Value = NoNota

            Try
                .ExecuteNonQuery()
            Catch SqlEx As System.Data.SqlClient.SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(CType(oComando, IDbCommand), SqlEx), SqlEx)
            Catch ex As Exception
                Throw ex
            End Try

        End With
    End Sub

    ''' <summary>
    ''' Opens a reader over the payment forms of a note. Only CdTipoNF shapes the SQL text, while
    ''' all three keys are bound as parameters, even when zero.
    ''' </summary>
    Private Function _ObterFormaDePagamento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As System.Data.Common.DbDataReader Implements INotaSaidaDAL._ObterFormaDePagamento
        Dim sSQL As String = NotaSaidaDALSQL._obterFormaDePagamentoSQL(CdTipoNF)
        Dim oComando As New System.Data.SqlClient.SqlCommand(sSQL, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        With oComando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters("@CdTipoNF").Value = CdTipoNF

            .Parameters.Add("@NoNota", SqlDbType.Int)
            .Parameters("@NoNota").Value = NoNota

            Try
                ' Returned open, like the other readers; the caller must read and close it before
                ' reusing the connection.
                Return .ExecuteReader
            Catch SqlEx As System.Data.SqlClient.SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(CType(oComando, IDbCommand), SqlEx), SqlEx)
            Catch ex As Exception
                Throw ex
            End Try

        End With
    End Function

End Class
