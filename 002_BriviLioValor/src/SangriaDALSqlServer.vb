' Reads and writes sangria records on SQL Server for the ISangriaDAL contract. Every SQL text
' comes from SangriaDALSQL, and every command runs on the connection held by the BancoDeDados
' passed in. Lookup methods bind a parameter only when its argument is nonzero, so zero means "no
' filter", and that choice must agree with the placeholders in the SQL text. Insert and update
' fill a fixed parameter set from a SangriaBO and turn unset fields into database NULL. Query
' methods return an open DbDataReader that the caller owns, and each SqlException is rewrapped as
' ExecuteSqlException with the original kept inside.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Each ISangriaDAL member is implemented as a Private method, so callers reach it only through an
''' ISangriaDAL reference. The class keeps no fields, so everything a call needs arrives in its
''' arguments.
''' </summary>
Public Class SangriaDALSqlServer
    Implements ISangriaDAL
    ''' <summary>
    ''' Runs the filtered search. The same thirteen filter values decide both the SQL text and which
    ''' parameters are bound. The reader stays open on BDados.Conexao and must be closed by the
    ''' caller before another command runs on that connection, unless the connection allows multiple
    ''' active result sets.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados,
                       Optional ByVal CdCaixa As Integer = 0,
                       Optional ByVal CdPessoaUsuaria As Integer = 0,
                       Optional ByVal CdSangria As Integer = 0,
                       Optional ByVal CdTipoRecebimento As Byte = 0,
                       Optional ByVal CdTipoSangria As Integer = 0,
                       Optional ByVal DtEmissaoInicial As DateTime = Nothing,
                       Optional ByVal DtEmissaoFinal As DateTime = Nothing,
                       Optional ByVal NoAcertoAbastecimento As Integer = 0,
                       Optional ByVal NoColetaDeSangria As Integer = 0,
                       Optional ByVal NoCoo As Integer = 0,
                       Optional ByVal NoIdentificacao As Integer = 0,
                       Optional ByVal NoImpressora As Byte = 0,
                       Optional ByVal NoLancamentoCaixaGeral As Integer = 0) _
                       As DbDataReader Implements ISangriaDAL._consultar
        ' The builder receives exactly the values that decide binding below, so every placeholder
        ' it writes must match a value that is nonzero here. A placeholder written for a zero
        ' value would stay unbound, and SQL Server would reject the statement with an
        ' undeclared-variable error.
        Dim sql As String = SangriaDALSQL._consultarSQLSelect(CdCaixa,
                                                CdPessoaUsuaria,
                                                CdSangria,
                                                CdTipoRecebimento,
                                                CdTipoSangria,
                                                DtEmissaoInicial,
                                                DtEmissaoFinal,
                                                NoAcertoAbastecimento,
                                                NoColetaDeSangria,
                                                NoCoo,
                                                NoIdentificacao,
                                                NoImpressora,
                                                NoLancamentoCaixaGeral)

        ' The command borrows the shared connection, which must already be open; SqlCommand does
        ' not open it, and ExecuteReader throws InvalidOperationException on a closed connection.
        Dim cmdSql As New SqlClient.SqlCommand(sql, BDados.Conexao)

        ' A filter is bound only when it is nonzero, so a real value of 0 can never be searched
        ' for. Passing CdCaixa = 0 drops the caixa condition instead of matching 0.
        If CdCaixa <> 0 Then
            With cmdSql
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmdSql
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdSangria <> 0 Then
            With cmdSql
                .Parameters.Add("@CdSangria", SqlDbType.Int)
                .Parameters("@CdSangria").Value = CdSangria
            End With
        End If

        ' CdTipoRecebimento arrives as a Byte but is bound as Int, which only widens it; a value
        ' of 200 is sent as 200.
        If CdTipoRecebimento <> 0 Then
            With cmdSql
                .Parameters.Add("@CdTipoRecebimento", SqlDbType.Int)
                .Parameters("@CdTipoRecebimento").Value = CdTipoRecebimento
            End With
        End If

        If CdTipoSangria <> 0 Then
            With cmdSql
                .Parameters.Add("@CdTipoSangria", SqlDbType.Int)
                .Parameters("@CdTipoSangria").Value = CdTipoSangria
            End With
        End If

        ' The date range is all or nothing. Both bounds must differ from the DateTime default
        ' value, so supplying only DtEmissaoInicial binds neither date, and the builder must leave
        ' both out in that case too.
        If DtEmissaoInicial <> Nothing And
           DtEmissaoFinal <> Nothing Then
            With cmdSql
                .Parameters.Add("@DtEmissaoInicial", SqlDbType.DateTime)
                .Parameters.Add("@DtEmissaoFinal", SqlDbType.DateTime)
                .Parameters("@DtEmissaoInicial").Value = DtEmissaoInicial
                .Parameters("@DtEmissaoFinal").Value = DtEmissaoFinal
            End With
        End If

        If NoAcertoAbastecimento <> 0 Then
            With cmdSql
                .Parameters.Add("@NoAcertoAbastecimento", SqlDbType.Int)
                .Parameters("@NoAcertoAbastecimento").Value = NoAcertoAbastecimento
            End With
        End If

        If NoColetaDeSangria <> 0 Then
            With cmdSql
                .Parameters.Add("@NoColetaDeSangria", SqlDbType.Int)
                .Parameters("@NoColetaDeSangria").Value = NoColetaDeSangria
            End With
        End If

        If NoCoo <> 0 Then
            With cmdSql
                .Parameters.Add("@NoCoo", SqlDbType.Int)
                .Parameters("@NoCoo").Value = NoCoo
            End With
        End If

        If NoIdentificacao <> 0 Then
            With cmdSql
                .Parameters.Add("@NoIdentificacao", SqlDbType.Int)
                .Parameters("@NoIdentificacao").Value = NoIdentificacao
            End With
        End If

        ' NoImpressora is also a Byte widened to Int, so its range on this path is 1 to 255, since
        ' 0 means unbound.
        If NoImpressora <> 0 Then
            With cmdSql
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters("@NoImpressora").Value = NoImpressora
            End With
        End If

        If NoLancamentoCaixaGeral <> 0 Then
            With cmdSql
                .Parameters.Add("@NoLancamentoCaixaGeral", SqlDbType.Int)
                .Parameters("@NoLancamentoCaixaGeral").Value = NoLancamentoCaixaGeral
            End With
        End If

        ' The reader is returned still open and the command is not disposed here, so the reader's
        ' lifetime is entirely in the caller's hands.
        Try
            Dim resultado As DbDataReader = cmdSql.ExecuteReader
            _consultar = resultado
        Catch ex As SqlException
            ' The replacement message is built by ParaString.MergeSqlEParametro from the failing
            ' command and the error, and the SqlException is kept as the inner exception so its
            ' server error number survives.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSql, ex), ex)
        Catch ex As Exception
            ' Any other exception, such as the InvalidOperationException from a closed connection,
            ' reaches the caller with its type unchanged.
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Fetches one record identified by the CdPessoaUsuaria and CdSangria pair, the same pair used
    ''' by _existe, _excluir and _obterNoCheckSum. The caller must close the returned reader. ByRef
    ''' has no effect on the caller here, because neither value is reassigned.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados,
                          ByRef CdPessoaUsuaria As Integer,
                          ByRef CdSangria As Integer) _
                       As DbDataReader Implements ISangriaDAL._obter

        ' Either key can be zero and is then left unbound below, so the builder must also omit its
        ' condition; otherwise the statement fails on the server.
        Dim sql As String = SangriaDALSQL._obterSQLSelect(CdPessoaUsuaria,
                                            CdSangria)

        Dim cmdSql As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With cmdSql
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdSangria <> 0 Then
            With cmdSql
                .Parameters.Add("@CdSangria", SqlDbType.Int)
                .Parameters("@CdSangria").Value = CdSangria
            End With
        End If

        Try
            Dim resultado As DbDataReader = cmdSql.ExecuteReader
            _obter = resultado
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Inserts one row from SangriaBO. _consultarComandoIncluir declares all seventeen parameters,
    ''' and this method only assigns their values. Every parameter always gets a value, either the
    ''' field or DBNull, so unlike the lookups nothing is left unbound. Each name here must match a
    ''' declared one exactly, or the Parameters indexer throws.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef SangriaBO As SangriaBO) Implements ISangriaDAL._incluir
        ' These parameter names use underscores (@Cd_Caixa), while the lookup methods use
        ' @CdCaixa; the two naming styles belong to different SQL texts and must not be mixed.
        Dim cmdSql As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With SangriaBO
            ' For codes and counters, zero means "not set" and is stored as NULL. For example,
            ' CdCaixa = 0 writes NULL and CdCaixa = 7 writes 7.
            If .CdCaixa <> 0 Then
                cmdSql.Parameters("@Cd_Caixa").Value = .CdCaixa
            Else
                cmdSql.Parameters("@Cd_Caixa").Value = Convert.DBNull
            End If

            If .CdPessoaUsuaria <> 0 Then
                cmdSql.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmdSql.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .CdSangria <> 0 Then
                cmdSql.Parameters("@Cd_Sangria").Value = .CdSangria
            Else
                cmdSql.Parameters("@Cd_Sangria").Value = Convert.DBNull
            End If

            If .CdTipoRecebimento <> 0 Then
                cmdSql.Parameters("@Cd_TipoRecebimento").Value = .CdTipoRecebimento
            Else
                cmdSql.Parameters("@Cd_TipoRecebimento").Value = Convert.DBNull
            End If

            If .CdTipoSangria <> 0 Then
                cmdSql.Parameters("@Cd_TipoSangria").Value = .CdTipoSangria
            Else
                cmdSql.Parameters("@Cd_TipoSangria").Value = Convert.DBNull
            End If

            ' A DtEmissao equal to the DateTime default is stored as NULL rather than as that
            ' default date.
            If .DtEmissao <> Nothing Then
                cmdSql.Parameters("@Dt_Emissao").Value = .DtEmissao
            Else
                cmdSql.Parameters("@Dt_Emissao").Value = Convert.DBNull
            End If

            ' The flag and several counters and amounts are tested with IsDBNull instead of
            ' against zero. Only a DBNull held by the business object becomes NULL, and a zero is
            ' stored as zero.
            If Not IsDBNull(.IcSincronizado) Then
                cmdSql.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmdSql.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If .NoAcertoAbastecimento <> 0 Then
                cmdSql.Parameters("@No_AcertoAbastecimento").Value = .NoAcertoAbastecimento
            Else
                cmdSql.Parameters("@No_AcertoAbastecimento").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoBDFezAtualizacao) Then
                cmdSql.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
            Else
                cmdSql.Parameters("@No_BDFezAtualizacao").Value = Convert.DBNull
            End If

            If .NoColetaDeSangria <> 0 Then
                cmdSql.Parameters("@No_ColetaDeSangria").Value = .NoColetaDeSangria
            Else
                cmdSql.Parameters("@No_ColetaDeSangria").Value = Convert.DBNull
            End If

            ' This is where the two rules diverge: NoCoo = 0 stores 0, while NoImpressora = 0
            ' further down stores NULL.
            If Not IsDBNull(.NoCoo) Then
                cmdSql.Parameters("@No_Coo").Value = .NoCoo
            Else
                cmdSql.Parameters("@No_Coo").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoIdentificacao) Then
                cmdSql.Parameters("@No_Identificacao").Value = .NoIdentificacao
            Else
                cmdSql.Parameters("@No_Identificacao").Value = Convert.DBNull
            End If

            If .NoImpressora <> 0 Then
                cmdSql.Parameters("@No_Impressora").Value = .NoImpressora
            Else
                cmdSql.Parameters("@No_Impressora").Value = Convert.DBNull
            End If

            If .NoLancamentoCaixaGeral <> 0 Then
                cmdSql.Parameters("@No_LancamentoCaixaGeral").Value = .NoLancamentoCaixaGeral
            Else
                cmdSql.Parameters("@No_LancamentoCaixaGeral").Value = Convert.DBNull
            End If

            ' Both amounts follow the IsDBNull rule, so a VlSangria of 0 is written as 0 and never
            ' turned into NULL.
            If Not IsDBNull(.VlConferenciaDeSangria) Then
                cmdSql.Parameters("@Vl_ConferenciaDeSangria").Value = .VlConferenciaDeSangria
            Else
                cmdSql.Parameters("@Vl_ConferenciaDeSangria").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlSangria) Then
                cmdSql.Parameters("@Vl_Sangria").Value = .VlSangria
            Else
                cmdSql.Parameters("@Vl_Sangria").Value = Convert.DBNull
            End If

            If .CdCaixaOrigem <> 0 Then
                cmdSql.Parameters("@Cd_CaixaOrigem").Value = .CdCaixaOrigem
            Else
                cmdSql.Parameters("@Cd_CaixaOrigem").Value = Convert.DBNull
            End If

        End With

        ' The affected-row count from ExecuteNonQuery is discarded, so only an exception signals
        ' failure; constraint violations arrive as SqlException and are rewrapped.
        Try
            cmdSql.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Updates a row using the same seventeen values and the same zero-or-DBNull-to-NULL rules as
    ''' _incluir. A new column needs a declaration in _consultarComandoAtualizar and a matching
    ''' block here, or the indexer below throws.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef SangriaBO As SangriaBO) Implements ISangriaDAL._alterar
        ' The UPDATE text is built with no arguments, so the WHERE clause and the SET list are
        ' fixed. The key values are sent through @Cd_PessoaUsuaria and @Cd_Sangria like any other
        ' field.
        Dim cmdSql As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With SangriaBO
            If .CdCaixa <> 0 Then
                cmdSql.Parameters("@Cd_Caixa").Value = .CdCaixa
            Else
                cmdSql.Parameters("@Cd_Caixa").Value = Convert.DBNull
            End If

            If .CdPessoaUsuaria <> 0 Then
                cmdSql.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmdSql.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .CdSangria <> 0 Then
                cmdSql.Parameters("@Cd_Sangria").Value = .CdSangria
            Else
                cmdSql.Parameters("@Cd_Sangria").Value = Convert.DBNull
            End If

            If .CdTipoRecebimento <> 0 Then
                cmdSql.Parameters("@Cd_TipoRecebimento").Value = .CdTipoRecebimento
            Else
                cmdSql.Parameters("@Cd_TipoRecebimento").Value = Convert.DBNull
            End If

            If .CdTipoSangria <> 0 Then
                cmdSql.Parameters("@Cd_TipoSangria").Value = .CdTipoSangria
            Else
                cmdSql.Parameters("@Cd_TipoSangria").Value = Convert.DBNull
            End If

            If .DtEmissao <> Nothing Then
                cmdSql.Parameters("@Dt_Emissao").Value = .DtEmissao
            Else
                cmdSql.Parameters("@Dt_Emissao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                cmdSql.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmdSql.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If .NoAcertoAbastecimento <> 0 Then
                cmdSql.Parameters("@No_AcertoAbastecimento").Value = .NoAcertoAbastecimento
            Else
                cmdSql.Parameters("@No_AcertoAbastecimento").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoBDFezAtualizacao) Then
                cmdSql.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
            Else
                cmdSql.Parameters("@No_BDFezAtualizacao").Value = Convert.DBNull
            End If

            If .NoColetaDeSangria <> 0 Then
                cmdSql.Parameters("@No_ColetaDeSangria").Value = .NoColetaDeSangria
            Else
                cmdSql.Parameters("@No_ColetaDeSangria").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoCoo) Then
                cmdSql.Parameters("@No_Coo").Value = .NoCoo
            Else
                cmdSql.Parameters("@No_Coo").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoIdentificacao) Then
                cmdSql.Parameters("@No_Identificacao").Value = .NoIdentificacao
            Else
                cmdSql.Parameters("@No_Identificacao").Value = Convert.DBNull
            End If

            If .NoImpressora <> 0 Then
                cmdSql.Parameters("@No_Impressora").Value = .NoImpressora
            Else
                cmdSql.Parameters("@No_Impressora").Value = Convert.DBNull
            End If

            If .NoLancamentoCaixaGeral <> 0 Then
                cmdSql.Parameters("@No_LancamentoCaixaGeral").Value = .NoLancamentoCaixaGeral
            Else
                cmdSql.Parameters("@No_LancamentoCaixaGeral").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlConferenciaDeSangria) Then
                cmdSql.Parameters("@Vl_ConferenciaDeSangria").Value = .VlConferenciaDeSangria
            Else
                cmdSql.Parameters("@Vl_ConferenciaDeSangria").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlSangria) Then
                cmdSql.Parameters("@Vl_Sangria").Value = .VlSangria
            Else
                cmdSql.Parameters("@Vl_Sangria").Value = Convert.DBNull
            End If

            If .CdCaixaOrigem <> 0 Then
                cmdSql.Parameters("@Cd_CaixaOrigem").Value = .CdCaixaOrigem
            Else
                cmdSql.Parameters("@Cd_CaixaOrigem").Value = Convert.DBNull
            End If

        End With

        ' The row count is not checked, so updating a key with no row completes silently.
        Try
            cmdSql.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Deletes by the CdPessoaUsuaria and CdSangria pair. Unlike the lookups, both values are
    ''' always bound, zero included, so a zero key is sent as 0 instead of dropping the condition.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados,
                        ByRef CdPessoaUsuaria As Integer,
                        ByRef CdSangria As Integer) Implements ISangriaDAL._excluir
        ' The helper only declares the two parameters; their values are assigned on the next two
        ' lines.
        Dim cmdSql As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdSangria)

        cmdSql.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        cmdSql.Parameters("@Cd_Sangria").Value = CdSangria

        Try
            cmdSql.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Reports whether a record with the given key exists by reading the first column of the first
    ''' row through ExecuteScalar. A key left at zero is not bound, so the SQL text must agree.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados,
                         ByRef CdPessoaUsuaria As Integer,
                         ByRef CdSangria As Integer) _
                       As Boolean Implements ISangriaDAL._existe

        Dim sql As String = SangriaDALSQL._existeSQLSelect(CdPessoaUsuaria,
                                           CdSangria)

        Dim cmdSql As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With cmdSql
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdSangria <> 0 Then
            With cmdSql
                .Parameters.Add("@CdSangria", SqlDbType.Int)
                .Parameters("@CdSangria").Value = CdSangria
            End With
        End If

        ' The scalar Object is converted to String implicitly, which relies on Option Strict being
        ' Off. When there are no rows, ExecuteScalar returns Nothing.
        Try
            Dim resultado As String = cmdSql.ExecuteScalar
            ' In VB, Nothing compares equal to String.Empty, so both a missing row and an
            ' empty-string column give False. Any other value gives True, including a numeric 0,
            ' which converts to "0".
            If resultado = String.Empty Then
                Return False
            End If
            Return True
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Runs the fixed identifier query and returns its scalar as an Integer; when there are no
    ''' rows, the result is Nothing, which converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ISangriaDAL._consultarIdentificador
        Dim sql As String =
        SangriaDALSQL._consultarSQLSelectIdentificador()

        Dim cmdSql As New SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            ' The Object-to-Integer conversion is implicit, so a non-numeric result raises
            ' InvalidCastException, which passes through the generic Catch unchanged.
            Return cmdSql.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns the check-sum scalar for one record key, with a database NULL reported as 0.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                ByRef CdPessoaUsuaria As Integer,
                ByRef CdSangria As Integer) _
                As Integer Implements ISangriaDAL._obterNoCheckSum

        Dim sql As String = SangriaDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria,
                                                        CdSangria)

        Dim cmdSql As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With cmdSql
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdSangria <> 0 Then
            With cmdSql
                .Parameters.Add("@CdSangria", SqlDbType.Int)
                .Parameters("@CdSangria").Value = CdSangria
            End With
        End If

        Try
            ' The query runs twice, once to test for DBNull and once to return the value, so it
            ' costs two round trips and the returned number comes from the second run. A no-row
            ' result (Nothing) is not DBNull, so it takes the second branch and converts to 0.
            If IsDBNull(cmdSql.ExecuteScalar) Then
                Return 0
            Else
                Return cmdSql.ExecuteScalar
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns the scalar of _obterValorTotalSagriaDoCaixaSQL as a Decimal. The builder receives
    ''' both filters, and each one is bound only when nonzero.
    ''' </summary>
    Private Function _obterValorTotalSagriaDoCaixa(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdCaixa As Integer) As Decimal Implements ISangriaDAL._obterValorTotalSagriaDoCaixa
        Dim sql As String = SangriaDALSQL._obterValorTotalSagriaDoCaixaSQL(CdPessoaUsuaria, CdCaixa)
        Dim cmdSql As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With cmdSql
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdCaixa <> 0 Then
            With cmdSql
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If

        Try
            ' CDec turns a no-row result (Nothing) into 0, so an empty match and a real total of 0
            ' look the same to the caller.
            Return CDec(cmdSql.ExecuteScalar)
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns an open reader over the grouped query. The builder takes no arguments, so the text
    ''' is the same whatever the filters. A zero CdPessoaUsuaria or CdCaixa therefore leaves its
    ''' placeholder unbound if the text uses it, and the server error surfaces as
    ''' ExecuteSqlException.
    ''' </summary>
    Private Function _sangriaAgrupadoTipoRecebimento(ByRef BDados As BancoDeDados,
                                                    ByRef CdPessoaUsuaria As Integer,
                                                    ByRef CdCaixa As Integer) _
                       As DbDataReader Implements ISangriaDAL._sangriaAgrupadoTipoRecebimento

        Dim sql As String = SangriaDALSQL._sangriaAgrupadoTipoRecebimentoSQL()

        Dim cmdSql As New SqlClient.SqlCommand(sql, BDados.Conexao)


        If CdPessoaUsuaria <> 0 Then
            With cmdSql
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdCaixa <> 0 Then
            With cmdSql
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If

        Try
            Dim resultado As DbDataReader = cmdSql.ExecuteReader
            _sangriaAgrupadoTipoRecebimento = resultado
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Uses the same fixed-text pattern. CdPessoaUsuaria and CdTipoSangria are bound only when
    ''' nonzero, and NoColetaDeSangria is always bound.
    ''' </summary>
    Private Function _consultarColetaSangria(ByRef BDados As BancoDeDados,
                                        CdPessoaUsuaria As Integer,
                                        NoColetaDeSangria As Integer,
                                        CdTipoSangria As Integer) As DbDataReader Implements ISangriaDAL._consultarColetaSangria

        Dim sql As String = SangriaDALSQL._consultarColetaSangriaSQL()

        Dim cmdSql As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With cmdSql
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' Bound unconditionally, so NoColetaDeSangria = 0 is sent as 0 and matches only rows that
        ' hold 0.
        With cmdSql
            .Parameters.Add("@NoColetaDeSangria", SqlDbType.Int)
            .Parameters("@NoColetaDeSangria").Value = NoColetaDeSangria
        End With

        If CdTipoSangria <> 0 Then
            With cmdSql
                .Parameters.Add("@CdTipoSangria", SqlDbType.Int)
                .Parameters("@CdTipoSangria").Value = CdTipoSangria
            End With
        End If

        Try
            Dim resultado As DbDataReader = cmdSql.ExecuteReader
            _consultarColetaSangria = resultado
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Fixed SQL text with both values bound only when nonzero; the caller reads and closes the
    ''' returned reader.
    ''' </summary>
    Private Function _consultarConferenciaDeColetaDeSangria(ByRef BDados As BancoDeDados,
                                                        CdPessoaUsuaria As Integer,
                                                        NoColetaDeSangria As Integer) As DbDataReader _
                                                        Implements ISangriaDAL._consultarConferenciaDeColetaDeSangria

        Dim sql As String = SangriaDALSQL._consultarConferenciaDeColetaDeSangriaSQL()

        Dim cmdSql As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With cmdSql
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoColetaDeSangria <> 0 Then
            With cmdSql
                .Parameters.Add("@NoColetaDeSangria", SqlDbType.Int)
                .Parameters("@NoColetaDeSangria").Value = NoColetaDeSangria
            End With
        End If

        Try
            Dim resultado As DbDataReader = cmdSql.ExecuteReader
            _consultarConferenciaDeColetaDeSangria = resultado
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' The sum is not returned as a scalar; it is read from the returned reader, which the caller
    ''' must close.
    ''' </summary>
    Private Function _consultarSomaDaColeta(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoColetaDeSangria As Integer) As DbDataReader Implements ISangriaDAL._consultarSomaDaColeta
        Dim sql As String = SangriaDALSQL._consultarSomaDaColetaSQL()

        Dim cmdSql As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With cmdSql
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoColetaDeSangria <> 0 Then
            With cmdSql
                .Parameters.Add("@NoColetaDeSangria", SqlDbType.Int)
                .Parameters("@NoColetaDeSangria").Value = NoColetaDeSangria
            End With
        End If

        Try
            Dim resultado As DbDataReader = cmdSql.ExecuteReader
            _consultarSomaDaColeta = resultado
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Runs the adjustment statement from _ajustarSangriaSQL for one record key and binds the
    ''' conference amount as Decimal.
    ''' </summary>
    Private Sub _ajustarSangria(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdSangria As Integer, VlConferenciaDeSangria As Decimal) Implements ISangriaDAL._ajustarSangria
        Dim sql As String = SangriaDALSQL._ajustarSangriaSQL()
        Dim cmdSql As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With cmdSql
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdSangria <> 0 Then
            With cmdSql
                .Parameters.Add("@CdSangria", SqlDbType.Int)
                .Parameters("@CdSangria").Value = CdSangria
            End With
        End If

        ' Comparing a Decimal with Nothing compares it against 0. An amount of exactly 0 is
        ' therefore never bound, and if the fixed text uses the placeholder, the statement fails
        ' on the server instead of writing 0.
        If VlConferenciaDeSangria <> Nothing Then
            With cmdSql
                .Parameters.Add("@VlConferenciaDeSangria", SqlDbType.Decimal)
                .Parameters("@VlConferenciaDeSangria").Value = VlConferenciaDeSangria
            End With
        End If

        Try
            cmdSql.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Builds the INSERT command with every parameter declared but no values; _incluir assigns
    ''' them. The fourth argument of Parameters.Add sets SourceColumn, which only a data adapter
    ''' reads, so it does not affect ExecuteNonQuery here.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim strSql As String = SangriaDALSQL._consultarSQLInsert()

        Dim cmdSql As New SqlClient.SqlCommand(strSql, conexao)
        With cmdSql
            ' SqlClient ignores the size argument for fixed-length types such as Int, DateTime and
            ' Bit; it would matter only for variable-length types.
            .Parameters.Add("@Cd_Caixa", SqlDbType.Int, 10, "Cd_Caixa")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_Sangria", SqlDbType.Int, 10, "Cd_Sangria")
            .Parameters.Add("@Cd_TipoRecebimento", SqlDbType.Int, 10, "Cd_TipoRecebimento")
            .Parameters.Add("@Cd_TipoSangria", SqlDbType.Int, 10, "Cd_TipoSangria")
            .Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_AcertoAbastecimento", SqlDbType.Int, 10, "No_AcertoAbastecimento")
            .Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")
            .Parameters.Add("@No_ColetaDeSangria", SqlDbType.Int, 10, "No_ColetaDeSangria")
            .Parameters.Add("@No_Coo", SqlDbType.Int, 10, "No_Coo")
            .Parameters.Add("@No_Identificacao", SqlDbType.Int, 10, "No_Identificacao")
            .Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
            .Parameters.Add("@No_LancamentoCaixaGeral", SqlDbType.Int, 10, "No_LancamentoCaixaGeral")
            .Parameters.Add("@Vl_ConferenciaDeSangria", SqlDbType.Decimal, 15, "Vl_ConferenciaDeSangria")
            .Parameters.Add("@Vl_Sangria", SqlDbType.Decimal, 15, "Vl_Sangria")
            .Parameters.Add("@Cd_CaixaOrigem", SqlDbType.Int, 10, "Cd_CaixaOrigem")
        End With
        Return cmdSql
    End Function
    ''' <summary>
    ''' Builds the UPDATE command with the same seventeen declarations as the insert helper. The two
    ''' lists and the two value-filling blocks in _incluir and _alterar must change together.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        Dim strSql As String = SangriaDALSQL._consultarSQLUpdate()

        Dim cmdSql As New SqlClient.SqlCommand(strSql, conexao)
        With cmdSql
            .Parameters.Add("@Cd_Caixa", SqlDbType.Int, 10, "Cd_Caixa")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_Sangria", SqlDbType.Int, 10, "Cd_Sangria")
            .Parameters.Add("@Cd_TipoRecebimento", SqlDbType.Int, 10, "Cd_TipoRecebimento")
            .Parameters.Add("@Cd_TipoSangria", SqlDbType.Int, 10, "Cd_TipoSangria")
            .Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_AcertoAbastecimento", SqlDbType.Int, 10, "No_AcertoAbastecimento")
            .Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")
            .Parameters.Add("@No_ColetaDeSangria", SqlDbType.Int, 10, "No_ColetaDeSangria")
            .Parameters.Add("@No_Coo", SqlDbType.Int, 10, "No_Coo")
            .Parameters.Add("@No_Identificacao", SqlDbType.Int, 10, "No_Identificacao")
            .Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
            .Parameters.Add("@No_LancamentoCaixaGeral", SqlDbType.Int, 10, "No_LancamentoCaixaGeral")
            .Parameters.Add("@Vl_ConferenciaDeSangria", SqlDbType.Decimal, 15, "Vl_ConferenciaDeSangria")
            .Parameters.Add("@Vl_Sangria", SqlDbType.Decimal, 15, "Vl_Sangria")
            .Parameters.Add("@Cd_CaixaOrigem", SqlDbType.Int, 10, "Cd_CaixaOrigem")
        End With
        Return cmdSql
    End Function
    ''' <summary>
    ''' Builds the DELETE command with only the two key parameters declared; _excluir assigns their
    ''' values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdSangria As Integer) As DbCommand
        Dim strSql As String = SangriaDALSQL._consultarSQLDelete()

        Dim cmdSql As New SqlClient.SqlCommand(strSql, conexao)
        With cmdSql
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_Sangria", SqlDbType.Int, 10, "Cd_Sangria")
        End With
        Return cmdSql
    End Function

End Class
