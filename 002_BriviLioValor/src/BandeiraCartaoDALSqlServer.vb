' Reads and writes card-brand records in SQL Server through ADO.NET. Every SQL text comes from
' BandeiraCartaoDALSQL and runs on the connection held by the BancoDeDados object the caller
' passes in. Query methods add a typed parameter only for each filter value that is non-zero or
' non-blank, so the SQL text and the parameter set both follow from the same arguments. Insert,
' update and delete instead get a command whose parameter list is fixed by a private builder, then
' fill it from a BandeiraCartaoBO or the key arguments. No method opens, closes or disposes the
' connection, and every SqlException is rethrown as ExecuteSqlException with the original kept as
' inner exception.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Implements IBandeiraCartaoDAL through private members, so these methods are reached only through
''' the interface; the class holds no fields, and every call builds its own command.
''' </summary>
Public Class BandeiraCartaoDALSqlServer : Implements IBandeiraCartaoDAL
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdBandeiraCartao As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal NmBandeiraCartao As String = "", Optional ByVal NoTipoBandeiraCartao As Int32 = 0, Optional ByVal CdAdministradoraCartao As Int32 = 0) As DbDataReader Implements IBandeiraCartaoDAL._consultar

        ' The same five values go to the SQL builder and to the parameter checks below, so every
        ' parameter the text refers to must be added here; changing which value counts as not
        ' given means changing both places.
        Dim Sql As String = BandeiraCartaoDALSQL._consultarSQLSelect(CdBandeiraCartao, CdPessoaUsuaria, NmBandeiraCartao, NoTipoBandeiraCartao, CdAdministradoraCartao)

        ' BDados.Conexao is cast to SqlConnection, so a connection of another provider fails here
        ' with an InvalidCastException; running the command also requires the connection to be
        ' open already.
        Dim Cmd As New SqlCommand(Sql, CType(BDados.Conexao, SqlConnection))

        ' Zero means the argument was not given and its parameter is left out; for example
        ' CdBandeiraCartao = 0 with CdPessoaUsuaria = 15 adds only @CdPessoaUsuaria.
        If CdBandeiraCartao <> 0 Then
            With Cmd
                .Parameters.Add("@CdBandeiraCartao", SqlDbType.Int)
                .Parameters("@CdBandeiraCartao").Value = CdBandeiraCartao
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' A name made only of spaces counts as absent, but a non-blank name is sent untrimmed,
        ' spaces included; VarChar with no size lets SqlClient take the length from the value.
        If NmBandeiraCartao.Trim <> "" Then
            With Cmd
                .Parameters.Add("@NmBandeiraCartao", SqlDbType.VarChar)
                .Parameters("@NmBandeiraCartao").Value = NmBandeiraCartao
            End With
        End If
        If NoTipoBandeiraCartao <> 0 Then
            With Cmd
                .Parameters.Add("@NoTipoBandeiraCartao", SqlDbType.Int)
                .Parameters("@NoTipoBandeiraCartao").Value = NoTipoBandeiraCartao
            End With
        End If

        If CdAdministradoraCartao <> 0 Then
            With Cmd
                .Parameters.Add("@CdAdministradoraCartao", SqlDbType.Int)
                .Parameters("@CdAdministradoraCartao").Value = CdAdministradoraCartao
            End With
        End If

        Try
            ' The reader is returned still open and tied to the command; whoever receives it must
            ' read and close it before running another command on the same connection, unless that
            ' connection allows multiple active result sets.
            Return Cmd.ExecuteReader()
        Catch eSql As SqlException
            ' The ExecuteSqlException message is built by ParaString.MergeSqlEParametro from the
            ' failing command and the error, and the SqlException stays reachable as the inner
            ' exception.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, eSql), eSql)
        Catch ex As Exception
            Throw (ex)
        End Try

    End Function

    ''' <summary>
    ''' Follows the same pattern as _consultar, limited to the two key values; the text comes from
    ''' _obterSQLSelect, and a zero key leaves its parameter out of both the text arguments and the
    ''' command.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdBandeiraCartao As Int32, ByRef CdPessoaUsuaria As Int32) As DbDataReader Implements IBandeiraCartaoDAL._obter

        Dim Sql As String = BandeiraCartaoDALSQL._obterSQLSelect(CdBandeiraCartao, CdPessoaUsuaria)

        Dim Cmd As New SqlCommand(Sql, CType(BDados.Conexao, SqlConnection))

        If CdBandeiraCartao <> 0 Then
            With Cmd
                .Parameters.Add("@CdBandeiraCartao", SqlDbType.Int)
                .Parameters("@CdBandeiraCartao").Value = CdBandeiraCartao
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Return Cmd.ExecuteReader()
        Catch eSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, eSql), eSql)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

    ''' <summary>
    ''' Fills the fixed insert command from the business object and runs it; the parameter names
    ''' used here must match those created in _consultarComandoIncluir, because looking up a name
    ''' the collection lacks throws.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef BandeiraCartaoBO As BandeiraCartaoBO) Implements IBandeiraCartaoDAL._incluir
        Dim cmd As DbCommand
        cmd = Me._consultarComandoIncluir(BDados.Conexao)

        With BandeiraCartaoBO
            ' Code fields use zero as no value: CdAdministradoraCartao = 0 is stored as NULL,
            ' while CdAdministradoraCartao = 4 is stored as 4.
            If .CdAdministradoraCartao <> 0 Then
                cmd.Parameters("@Cd_AdministradoraCartao").Value = .CdAdministradoraCartao
            Else
                cmd.Parameters("@Cd_AdministradoraCartao").Value = Convert.DBNull
            End If
            ' The card code follows the same rule, so inserting with a zero CdBandeiraCartao sends
            ' NULL for that column.
            If .CdBandeiraCartao <> 0 Then
                cmd.Parameters("@Cd_BandeiraCartao").Value = .CdBandeiraCartao
            Else
                cmd.Parameters("@Cd_BandeiraCartao").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdConPag <> 0 Then
                cmd.Parameters("@Cd_ConPag").Value = .CdConPag
            Else
                cmd.Parameters("@Cd_ConPag").Value = Convert.DBNull
            End If
            If .CdContaGerencialAFaturar <> 0 Then
                cmd.Parameters("@Cd_ContaGerencialAFaturar").Value = .CdContaGerencialAFaturar
            Else
                cmd.Parameters("@Cd_ContaGerencialAFaturar").Value = Convert.DBNull
            End If
            ' Fields tested with IsDBNull are written as they are unless they hold DBNull.Value,
            ' so a zero in them is stored as zero rather than NULL, unlike the code fields above.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            ' Only Nothing becomes NULL; an empty string is stored as an empty string.
            If .NmBandeiraCartao IsNot Nothing Then
                cmd.Parameters("@Nm_BandeiraCartao").Value = .NmBandeiraCartao
            Else
                cmd.Parameters("@Nm_BandeiraCartao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoBandeiraCartao) Then
                cmd.Parameters("@No_TipoBandeiraCartao").Value = .NoTipoBandeiraCartao
            Else
                cmd.Parameters("@No_TipoBandeiraCartao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtParcelas) Then
                cmd.Parameters("@Qt_Parcelas").Value = .QtParcelas
            Else
                cmd.Parameters("@Qt_Parcelas").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtPrazoRecebimento) Then
                cmd.Parameters("@Qt_PrazoRecebimento").Value = .QtPrazoRecebimento
            Else
                cmd.Parameters("@Qt_PrazoRecebimento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.TxAdministracao) Then
                cmd.Parameters("@Tx_Administracao").Value = .TxAdministracao
            Else
                cmd.Parameters("@Tx_Administracao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoTipoBandeiraNfe) Then
                cmd.Parameters("@No_TipoBandeiraNfe").Value = .NoTipoBandeiraNfe
            Else
                cmd.Parameters("@No_TipoBandeiraNfe").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoBandeiraNaConciliadoraCartao) Then
                cmd.Parameters("@No_BandeiraNaConciliadoraCartao").Value = .NoBandeiraNaConciliadoraCartao
            Else
                cmd.Parameters("@No_BandeiraNaConciliadoraCartao").Value = Convert.DBNull
            End If

        End With

        Try
            ' The affected-row count from ExecuteNonQuery is discarded, so an insert that touches
            ' no row raises nothing here.
            cmd.ExecuteNonQuery()
        Catch eSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, eSql), eSql)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors _incluir field for field against the update command from _consultarComandoAtualizar;
    ''' a column added to one method and its builder has to be added to the other pair too, or
    ''' inserts and updates will write different sets of columns.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef BandeiraCartaoBO As BandeiraCartaoBO) Implements IBandeiraCartaoDAL._alterar
        Dim cmd As DbCommand
        cmd = Me._consultarComandoAtualizar(BDados.Conexao)

        With BandeiraCartaoBO
            ' As in _incluir, zero in any code field is written as NULL, while the IsDBNull-tested
            ' fields keep their zeros.
            If .CdAdministradoraCartao <> 0 Then
                cmd.Parameters("@Cd_AdministradoraCartao").Value = .CdAdministradoraCartao
            Else
                cmd.Parameters("@Cd_AdministradoraCartao").Value = Convert.DBNull
            End If
            If .CdBandeiraCartao <> 0 Then
                cmd.Parameters("@Cd_BandeiraCartao").Value = .CdBandeiraCartao
            Else
                cmd.Parameters("@Cd_BandeiraCartao").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdConPag <> 0 Then
                cmd.Parameters("@Cd_ConPag").Value = .CdConPag
            Else
                cmd.Parameters("@Cd_ConPag").Value = Convert.DBNull
            End If
            If .CdContaGerencialAFaturar <> 0 Then
                cmd.Parameters("@Cd_ContaGerencialAFaturar").Value = .CdContaGerencialAFaturar
            Else
                cmd.Parameters("@Cd_ContaGerencialAFaturar").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NmBandeiraCartao IsNot Nothing Then
                cmd.Parameters("@Nm_BandeiraCartao").Value = .NmBandeiraCartao
            Else
                cmd.Parameters("@Nm_BandeiraCartao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoBandeiraCartao) Then
                cmd.Parameters("@No_TipoBandeiraCartao").Value = .NoTipoBandeiraCartao
            Else
                cmd.Parameters("@No_TipoBandeiraCartao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtParcelas) Then
                cmd.Parameters("@Qt_Parcelas").Value = .QtParcelas
            Else
                cmd.Parameters("@Qt_Parcelas").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtPrazoRecebimento) Then
                cmd.Parameters("@Qt_PrazoRecebimento").Value = .QtPrazoRecebimento
            Else
                cmd.Parameters("@Qt_PrazoRecebimento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.TxAdministracao) Then
                cmd.Parameters("@Tx_Administracao").Value = .TxAdministracao
            Else
                cmd.Parameters("@Tx_Administracao").Value = Convert.DBNull
            End If


            If Not IsDBNull(.NoTipoBandeiraNfe) Then
                cmd.Parameters("@No_TipoBandeiraNfe").Value = .NoTipoBandeiraNfe
            Else
                cmd.Parameters("@No_TipoBandeiraNfe").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoBandeiraNaConciliadoraCartao) Then
                cmd.Parameters("@No_BandeiraNaConciliadoraCartao").Value = .NoBandeiraNaConciliadoraCartao
            Else
                cmd.Parameters("@No_BandeiraNaConciliadoraCartao").Value = Convert.DBNull
            End If

        End With
        Try
            ' The update's row count is ignored, so updating a record that does not exist
            ' completes without error.
            cmd.ExecuteNonQuery()
        Catch eSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, eSql), eSql)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the query methods, both keys are always assigned, so a zero key is sent as the value
    ''' 0 and is neither left out nor turned into NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdBandeiraCartao As Int32, ByRef CdPessoaUsuaria As Int32) Implements IBandeiraCartaoDAL._excluir
        Dim cmd As DbCommand
        cmd = Me._consultarComandoExcluir(BDados.Conexao, CdBandeiraCartao, CdPessoaUsuaria)

        cmd.Parameters("@Cd_BandeiraCartao").Value = CdBandeiraCartao
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        Try
            cmd.ExecuteNonQuery()
        Catch eSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, eSql), eSql)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub

    ''' <summary>
    ''' Answers whether the existence query yields a non-empty first value; parameters are added on
    ''' the same zero rule as in _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdBandeiraCartao As Int32, ByRef CdPessoaUsuaria As Int32) As Boolean Implements IBandeiraCartaoDAL._existe

        Dim sql As String
        sql = BandeiraCartaoDALSQL._existeSQLSelect(CdBandeiraCartao, CdPessoaUsuaria)
        Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

        If CdBandeiraCartao <> 0 Then
            With cmd
                .Parameters.Add("@CdBandeiraCartao", SqlDbType.Int)
                .Parameters("@CdBandeiraCartao").Value = CdBandeiraCartao
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If


        Dim Ret As String

        Try
            ' ExecuteScalar gives Nothing when no row comes back, and VB compares a Nothing string
            ' as equal to String.Empty, so no row returns False; a numeric first value such as 5
            ' becomes "5" and returns True.
            Ret = CType(cmd.ExecuteScalar, String)
            If Ret <> String.Empty Then Return True
            Return False
        Catch eSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, eSql), eSql)
        Catch ex As Exception
            Throw (ex)
        End Try

    End Function

    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements IBandeiraCartaoDAL._consultarIdentificador

        Dim sql As String
        sql = BandeiraCartaoDALSQL._consultarSQLSelectIdentificador
        Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

        Try
            ' The first column of the first row is converted to Integer; when no row comes back
            ' ExecuteScalar gives Nothing, which CType turns into 0.
            Return CType(cmd.ExecuteScalar, Integer)
        Catch eSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, eSql), eSql)
        Catch ex As Exception
            Throw (ex)
        End Try

    End Function

    ''' <summary>
    ''' Reads the stored checksum number for one record, filtering on the same zero rule as
    ''' _consultar.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdBandeiraCartao As Int32, ByRef CdPessoaUsuaria As Int32) As Int32 Implements IBandeiraCartaoDAL._obterNoCheckSum
        Dim sql As String
        sql = BandeiraCartaoDALSQL._obterNoCheckSumSQLSelect(CdBandeiraCartao, CdPessoaUsuaria)
        Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

        If CdBandeiraCartao <> 0 Then
            With cmd
                .Parameters.Add("@CdBandeiraCartao", SqlDbType.Int)
                .Parameters("@CdBandeiraCartao").Value = CdBandeiraCartao
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' The query runs twice: once to test for NULL, which returns 0, and again to read the
            ' number; no row gives Nothing, which is not DBNull, so the second call converts it to
            ' 0.
            If IsDBNull(cmd.ExecuteScalar) Then Return 0
            Return CType(cmd.ExecuteScalar, Integer)
        Catch eSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, eSql), eSql)
        Catch ex As Exception
            Throw (ex)
        End Try

    End Function

    ''' <summary>
    ''' Only the card code is sent to the record checksum update; CdPessoaUsuaria from the object is
    ''' not passed, and a zero code becomes NULL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef BandeiraCartaoBO As BandeiraCartaoBO) Implements IBandeiraCartaoDAL._atualizarCheckSumDeRegistroPAF
        Dim cmd As DbCommand
        cmd = Me._obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With BandeiraCartaoBO
            If .CdBandeiraCartao <> 0 Then
                cmd.Parameters("@Cd_BandeiraCartao").Value = .CdBandeiraCartao
            Else
                cmd.Parameters("@Cd_BandeiraCartao").Value = Convert.DBNull
            End If
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch eSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, eSql), eSql)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-level checksum update built by _obterComandoAtualizarCheckSumDeTabelaPAF,
    ''' which takes no parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IBandeiraCartaoDAL._atualizarCheckSumDeTabelaPAF
        Dim cmd As DbCommand
        cmd = Me._obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch eSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, eSql), eSql)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub

    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IBandeiraCartaoDAL._validarCheckSumDeTabelaPAF
        Dim sql As String
        sql = BandeiraCartaoDALSQL._selectValidarCheckSumDeTabelaPAFSQL
        Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

        Dim ret As Boolean = False
        Try
            ' The scalar is compared with zero through late binding: a result of 0 marks the table
            ' as valid and any other number as invalid.
            If cmd.ExecuteScalar = 0 Then ret = True
            Return ret
        Catch eSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, eSql), eSql)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef BandeiraCartaoBO As BandeiraCartaoBO) As Boolean Implements IBandeiraCartaoDAL._validarCheckSumDeRegistroPAF
        Dim sql As String
        sql = BandeiraCartaoDALSQL._selectValidarCheckSumDeRegistroPAFSQL
        Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))
        ' The parameter is created inline instead of through a builder; its size and source-column
        ' arguments have no effect on an Int value assigned by hand.
        cmd.Parameters.Add("@Cd_BandeiraCartao", SqlDbType.Int, 10, "Cd_BandeiraCartao")

        With BandeiraCartaoBO
            If .CdBandeiraCartao <> 0 Then
                cmd.Parameters("@Cd_BandeiraCartao").Value = .CdBandeiraCartao
            Else
                cmd.Parameters("@Cd_BandeiraCartao").Value = Convert.DBNull
            End If
        End With
        Dim ret As Boolean
        Try
            ' Uses the same zero test as the table check, here for the single record picked by the
            ' card code.
            If cmd.ExecuteScalar = 0 Then ret = True
            Return ret
        Catch eSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, eSql), eSql)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

    ''' <summary>
    ''' Runs an update on entries for one brand and user; these arguments are passed by value, and
    ''' each zero argument leaves its parameter out.
    ''' </summary>
    Private Sub _alterarLancamentoBandeiraCartao(ByRef BDados As BancoDeDados, CdBandeiraCartao As Integer, CdPessoaUsuaria As Integer) Implements IBandeiraCartaoDAL._alterarLancamentoBandeiraCartao
        Dim sql As String
        sql = BandeiraCartaoDALSQL._alterarLancamentoBandeiraCartaoSQL
        Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))
        If CdBandeiraCartao <> 0 Then
            With cmd
                .Parameters.Add("@CdBandeiraCartao", SqlDbType.Int)
                .Parameters("@CdBandeiraCartao").Value = CdBandeiraCartao
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            cmd.ExecuteNonQuery()
        Catch eSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, eSql), eSql)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub

    ''' <summary>
    ''' Tells whether the query's scalar is greater than zero for the given user, brand and bank
    ''' credit date; each filter is optional on the same rules as in _consultar.
    ''' </summary>
    Private Function _existeExtratoEletronicoParaBandeira(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdBandeiraCartao As Integer, DtCreditoBanco As Date) As Boolean Implements IBandeiraCartaoDAL._existeExtratoEletronicoParaBandeira
        Dim sql As String
        sql = BandeiraCartaoDALSQL._existeExtratoEletronicoParaBandeiraSQL
        Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdBandeiraCartao <> 0 Then
            With cmd
                .Parameters.Add("@CdBandeiraCartao", SqlDbType.Int)
                .Parameters("@CdBandeiraCartao").Value = CdBandeiraCartao
            End With
        End If

        ' The literal #12:00:00 AM# equals the default Date, midnight of 1 January of year 1, so
        ' an unset date leaves @DtCreditoBanco out; SqlDbType.Date sends only the day and drops
        ' any time of day.
        If DtCreditoBanco <> #12:00:00 AM# Then
            With cmd
                .Parameters.Add("@DtCreditoBanco", SqlDbType.Date)
                .Parameters("@DtCreditoBanco").Value = DtCreditoBanco
            End With
        End If

        Try
            ' Late-bound comparison: a scalar of 3 returns True, and 0 returns False.
            If cmd.ExecuteScalar > 0 Then Return True
            Return False
        Catch eSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, eSql), eSql)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

#Region "Comandos"

#Region "gerenciamento"

    ''' <summary>
    ''' Creates the insert command with thirteen parameters declared but no values set; _incluir
    ''' then fills each one by name before running it.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String
        sql = BandeiraCartaoDALSQL._consultarSQLInsert
        Dim comando As New SqlCommand(sql, CType(conexao, SqlConnection))

        ' The fourth argument names a source column, which only a data adapter would read; here
        ' values are assigned directly. These underscore names must match the insert text in
        ' BandeiraCartaoDALSQL, while the query methods use the names without underscores.
        comando.Parameters.Add("@Cd_AdministradoraCartao", SqlDbType.Int, 10, "Cd_AdministradoraCartao")
        comando.Parameters.Add("@Cd_BandeiraCartao", SqlDbType.Int, 10, "Cd_BandeiraCartao")
        comando.Parameters.Add("@Cd_ConPag", SqlDbType.Int, 10, "Cd_ConPag")
        comando.Parameters.Add("@Cd_ContaGerencialAFaturar", SqlDbType.Int, 10, "Cd_ContaGerencialAFaturar")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        ' With the size fixed at 40, SqlClient sends at most 40 characters of the brand name.
        comando.Parameters.Add("@Nm_BandeiraCartao", SqlDbType.VarChar, 40, "Nm_BandeiraCartao")
        comando.Parameters.Add("@No_TipoBandeiraCartao", SqlDbType.Int, 10, "No_TipoBandeiraCartao")
        comando.Parameters.Add("@Qt_Parcelas", SqlDbType.Int, 10, "Qt_Parcelas")
        comando.Parameters.Add("@Qt_PrazoRecebimento", SqlDbType.Int, 10, "Qt_PrazoRecebimento")
        comando.Parameters.Add("@Tx_Administracao", SqlDbType.Decimal, 15, "Tx_Administracao")
        comando.Parameters.Add("@No_TipoBandeiraNfe", SqlDbType.Int, 10, "No_TipoBandeiraNfe")
        comando.Parameters.Add("@No_BandeiraNaConciliadoraCartao", SqlDbType.Int, 10, "No_BandeiraNaConciliadoraCartao")

        Return comando
    End Function

    ''' <summary>
    ''' Declares the same thirteen parameters as the insert builder, for the update text; the two
    ''' lists have to stay identical because _alterar assigns every one of them by name.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String
        sql = BandeiraCartaoDALSQL._consultarSQLUpdate
        Dim comando As New SqlCommand(sql, CType(conexao, SqlConnection))

        comando.Parameters.Add("@Cd_AdministradoraCartao", SqlDbType.Int, 10, "Cd_AdministradoraCartao")
        comando.Parameters.Add("@Cd_BandeiraCartao", SqlDbType.Int, 10, "Cd_BandeiraCartao")
        comando.Parameters.Add("@Cd_ConPag", SqlDbType.Int, 10, "Cd_ConPag")
        comando.Parameters.Add("@Cd_ContaGerencialAFaturar", SqlDbType.Int, 10, "Cd_ContaGerencialAFaturar")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@Nm_BandeiraCartao", SqlDbType.VarChar, 40, "Nm_BandeiraCartao")
        comando.Parameters.Add("@No_TipoBandeiraCartao", SqlDbType.Int, 10, "No_TipoBandeiraCartao")
        comando.Parameters.Add("@Qt_Parcelas", SqlDbType.Int, 10, "Qt_Parcelas")
        comando.Parameters.Add("@Qt_PrazoRecebimento", SqlDbType.Int, 10, "Qt_PrazoRecebimento")
        comando.Parameters.Add("@Tx_Administracao", SqlDbType.Decimal, 15, "Tx_Administracao")
        comando.Parameters.Add("@No_TipoBandeiraNfe", SqlDbType.Int, 10, "No_TipoBandeiraNfe")
        comando.Parameters.Add("@No_BandeiraNaConciliadoraCartao", SqlDbType.Int, 10, "No_BandeiraNaConciliadoraCartao")

        Return comando
    End Function

    ''' <summary>
    ''' Declares the two key parameters of the delete text; their values are set afterwards by
    ''' _excluir.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdBandeiraCartao As Int32, ByRef CdPessoaUsuaria As Int32) As DbCommand
        Dim sql As String
        sql = BandeiraCartaoDALSQL._consultarSQLDelete
        Dim comando As New SqlCommand(sql, CType(conexao, SqlConnection))

        comando.Parameters.Add("@Cd_BandeiraCartao", SqlDbType.Int, 10, "Cd_BandeiraCartao")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        Return comando
    End Function

#End Region

    ''' <summary>
    ''' Builds the record checksum update with only the card-code parameter, which
    ''' _atualizarCheckSumDeRegistroPAF fills.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String
        sql = BandeiraCartaoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        Dim comando As New SqlCommand(sql, CType(conexao, SqlConnection))

        comando.Parameters.Add("@Cd_BandeiraCartao", SqlDbType.Int, 10, "Cd_BandeiraCartao")

        Return comando
    End Function
    ''' <summary>
    ''' Wraps the table checksum update text in a command with no parameters.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String
        sql = BandeiraCartaoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
        Dim comando As New SqlCommand(sql, CType(conexao, SqlConnection))

        Return comando
    End Function

#End Region

End Class
