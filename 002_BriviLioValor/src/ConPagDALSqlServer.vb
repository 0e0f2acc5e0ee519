' Reads, inserts, updates, deletes and checks the existence of ConPag rows in SQL Server, and
' maintains and validates their checksums. Each public operation gets its SQL text from
' ConPagDALSQL, builds a SqlCommand on the open connection held by BancoDeDados, binds parameters
' and then runs it. The connection is cast to SqlConnection each time, so BancoDeDados must carry
' an open SqlConnection before any method here is called. Every SqlException is rethrown as
' ExecuteSqlException, with a message from MergeSqlEParametro that combines the failed command and
' the error, and the original exception is kept as the inner exception. The rows are keyed by the
' pair CdConPag and CdPessoaUsuaria.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Implements IConPagDAL with Private members, so callers reach these methods only through an
''' IConPagDAL reference and not through the class itself. Arguments are passed ByRef, but no method
''' here assigns to them, so the caller's variables are left unchanged.
''' </summary>
Public Class ConPagDALSqlServer : Implements IConPagDAL


#Region "Consultar - Read - Select"

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdConPag As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoTipoFaturamento As Integer = 0) As DbDataReader Implements IConPagDAL._consultar

        ' The SQL text and the parameter set are both built from the same three arguments, so each
        ' filter test here has to match its counterpart in ConPagDALSQL.
        Dim SQLTexto As String = ConPagDALSQL._consultarSQLSelect(CdConPag, CdPessoaUsuaria, NoTipoFaturamento)
        Dim SQLCmdSelect As SqlCommand = New SqlCommand(SQLTexto, DirectCast(BDados.Conexao, SqlConnection))

        ' These select-side parameter names have no underscore (@CdConPag), while the insert,
        ' update, delete and checksum commands use @Cd_ConPag. Each name must match the SQL text
        ' it is used with.
        If CdConPag <> 0 Then
             SQLCmdSelect.Parameters.Add("@CdConPag", SqlDbType.Int)
             SQLCmdSelect.Parameters("@CdConPag").Value = CdConPag
        End If
        If CdPessoaUsuaria <> 0 Then
             SQLCmdSelect.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
             SQLCmdSelect.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End If
        If NoTipoFaturamento <> 0 Then
             SQLCmdSelect.Parameters.Add("@NoTipoFaturamento", SqlDbType.Int)
             SQLCmdSelect.Parameters("@NoTipoFaturamento").Value = NoTipoFaturamento
        End If
        Try
            ' ExecuteReader runs at once. A SQL error therefore surfaces here and is wrapped, but
            ' errors raised while reading later rows reach the caller directly.
            Return SQLCmdSelect.ExecuteReader()
        Catch excSql As SqlException
            ' MergeSqlEParametro receives the command, so the wrapped message can include the SQL
            ' text and parameter values that failed.
            Throw New ExecuteSqlException(MergeSqlEParametro(SQLCmdSelect, excSql), excSql)
        Catch exc As Exception
            Throw exc
        End Try

    End Function

    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdConPag As Integer, ByRef CdPessoaUsuaria As Integer) As DbDataReader Implements IConPagDAL._obter

        Dim SQLTexto As String = ConPagDALSQL._obterSQLSelect(CdConPag, CdPessoaUsuaria)
        Dim SQLCmdSelect As SqlCommand = New SqlCommand(SQLTexto, DirectCast(BDados.Conexao, SqlConnection))

        If CdConPag <> 0 Then
             SQLCmdSelect.Parameters.Add("@CdConPag", SqlDbType.Int)
             SQLCmdSelect.Parameters("@CdConPag").Value = CdConPag
        End If
        If CdPessoaUsuaria <> 0 Then
             SQLCmdSelect.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
             SQLCmdSelect.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End If
        Try
            Return SQLCmdSelect.ExecuteReader()
        Catch excSql As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(SQLCmdSelect, excSql), excSql)
        Catch exc As Exception
            Throw exc
        End Try

    End Function

#End Region

#Region "Incluir - Create - INSERT"

    ''' <summary>
    ''' Inserts one row from the ConPagBO fields. The command comes from _consultarComandoIncluir
    ''' with all 25 parameters already declared, and each one is filled here by name. A name missing
    ''' in either place makes the Parameters indexer throw before the insert runs. The row key is
    ''' taken from the object as given, so the caller must set CdConPag beforehand.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ConPagBO As ConPagBO) Implements IConPagDAL._incluir

        Dim cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With ConPagBO
            ' Comparing an Integer to Nothing is the same as comparing it to 0. A key of 0 is
            ' therefore stored as database NULL rather than as zero, which is different from
            ' _excluir, where 0 is sent as a plain value.
            If Not .CdConPag = Nothing Then
               cmd.Parameters("@Cd_ConPag").Value = .CdConPag
            Else
               cmd.Parameters("@Cd_ConPag").Value = Convert.DBNull
            End If
            If Not .CdPessoaUsuaria = Nothing Then
               cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
               cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' The remaining fields are tested with IsDBNull, not against Nothing. A field holding
            ' DBNull.Value becomes SQL NULL, while any other value, zero included, is sent as-is;
            ' a QtA1 of 0, for instance, is stored as 0.
            If Not IsDBNull(.IcSincronizado) Then
               cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
               cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoFaturamento) Then
               cmd.Parameters("@No_TipoFaturamento").Value = .NoTipoFaturamento
            Else
               cmd.Parameters("@No_TipoFaturamento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtA1) Then
               cmd.Parameters("@Qt_A1").Value = .QtA1
            Else
               cmd.Parameters("@Qt_A1").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtA2) Then
               cmd.Parameters("@Qt_A2").Value = .QtA2
            Else
               cmd.Parameters("@Qt_A2").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtA3) Then
               cmd.Parameters("@Qt_A3").Value = .QtA3
            Else
               cmd.Parameters("@Qt_A3").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtA4) Then
               cmd.Parameters("@Qt_A4").Value = .QtA4
            Else
               cmd.Parameters("@Qt_A4").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtA5) Then
               cmd.Parameters("@Qt_A5").Value = .QtA5
            Else
               cmd.Parameters("@Qt_A5").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtDe1) Then
               cmd.Parameters("@Qt_De1").Value = .QtDe1
            Else
               cmd.Parameters("@Qt_De1").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtDe2) Then
               cmd.Parameters("@Qt_De2").Value = .QtDe2
            Else
               cmd.Parameters("@Qt_De2").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtDe3) Then
               cmd.Parameters("@Qt_De3").Value = .QtDe3
            Else
               cmd.Parameters("@Qt_De3").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtDe4) Then
               cmd.Parameters("@Qt_De4").Value = .QtDe4
            Else
               cmd.Parameters("@Qt_De4").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtDe5) Then
               cmd.Parameters("@Qt_De5").Value = .QtDe5
            Else
               cmd.Parameters("@Qt_De5").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtDiasPrazo) Then
               cmd.Parameters("@Qt_DiasPrazo").Value = .QtDiasPrazo
            Else
               cmd.Parameters("@Qt_DiasPrazo").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtFechamento1) Then
               cmd.Parameters("@Qt_Fechamento1").Value = .QtFechamento1
            Else
               cmd.Parameters("@Qt_Fechamento1").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtFechamento2) Then
               cmd.Parameters("@Qt_Fechamento2").Value = .QtFechamento2
            Else
               cmd.Parameters("@Qt_Fechamento2").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtFechamento3) Then
               cmd.Parameters("@Qt_Fechamento3").Value = .QtFechamento3
            Else
               cmd.Parameters("@Qt_Fechamento3").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtFechamento4) Then
               cmd.Parameters("@Qt_Fechamento4").Value = .QtFechamento4
            Else
               cmd.Parameters("@Qt_Fechamento4").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtFechamento5) Then
               cmd.Parameters("@Qt_Fechamento5").Value = .QtFechamento5
            Else
               cmd.Parameters("@Qt_Fechamento5").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtPagamento1) Then
               cmd.Parameters("@Qt_Pagamento1").Value = .QtPagamento1
            Else
               cmd.Parameters("@Qt_Pagamento1").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtPagamento2) Then
               cmd.Parameters("@Qt_Pagamento2").Value = .QtPagamento2
            Else
               cmd.Parameters("@Qt_Pagamento2").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtPagamento3) Then
               cmd.Parameters("@Qt_Pagamento3").Value = .QtPagamento3
            Else
               cmd.Parameters("@Qt_Pagamento3").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtPagamento4) Then
               cmd.Parameters("@Qt_Pagamento4").Value = .QtPagamento4
            Else
               cmd.Parameters("@Qt_Pagamento4").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtPagamento5) Then
               cmd.Parameters("@Qt_Pagamento5").Value = .QtPagamento5
            Else
               cmd.Parameters("@Qt_Pagamento5").Value = Convert.DBNull
            End If
        End With
        Try
            ' ExecuteNonQuery returns the affected-row count, but the result is discarded, so
            ' callers cannot tell an insert that changed nothing from one that succeeded.
            cmd.ExecuteNonQuery()
        Catch excSql As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, excSql), excSql)
        Catch exc As Exception
            Throw exc
        End Try

    End Sub

#End Region

#Region "XmlUpdate - UPDATE"

    ''' <summary>
    ''' Updates one row from the ConPagBO fields, binding parameters exactly as _incluir does but
    ''' with the command from _consultarComandoAtualizar. The key fields select the row, so a key of
    ''' 0 becomes NULL here too. If no row matches, the update changes nothing and no error is
    ''' raised, because the affected-row count is ignored.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ConPagBO As ConPagBO) Implements IConPagDAL._alterar

        Dim cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With ConPagBO
            ' As in the insert, a zero key part becomes DBNull.
            If Not .CdConPag = Nothing Then
               cmd.Parameters("@Cd_ConPag").Value = .CdConPag
            Else
               cmd.Parameters("@Cd_ConPag").Value = Convert.DBNull
            End If
            If Not .CdPessoaUsuaria = Nothing Then
               cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
               cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' Every non-key field is copied on each update, so the full current state of the
            ' object overwrites the stored row, not just the changed fields.
            If Not IsDBNull(.IcSincronizado) Then
               cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
               cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoFaturamento) Then
               cmd.Parameters("@No_TipoFaturamento").Value = .NoTipoFaturamento
            Else
               cmd.Parameters("@No_TipoFaturamento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtA1) Then
               cmd.Parameters("@Qt_A1").Value = .QtA1
            Else
               cmd.Parameters("@Qt_A1").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtA2) Then
               cmd.Parameters("@Qt_A2").Value = .QtA2
            Else
               cmd.Parameters("@Qt_A2").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtA3) Then
               cmd.Parameters("@Qt_A3").Value = .QtA3
            Else
               cmd.Parameters("@Qt_A3").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtA4) Then
               cmd.Parameters("@Qt_A4").Value = .QtA4
            Else
               cmd.Parameters("@Qt_A4").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtA5) Then
               cmd.Parameters("@Qt_A5").Value = .QtA5
            Else
               cmd.Parameters("@Qt_A5").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtDe1) Then
               cmd.Parameters("@Qt_De1").Value = .QtDe1
            Else
               cmd.Parameters("@Qt_De1").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtDe2) Then
               cmd.Parameters("@Qt_De2").Value = .QtDe2
            Else
               cmd.Parameters("@Qt_De2").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtDe3) Then
               cmd.Parameters("@Qt_De3").Value = .QtDe3
            Else
               cmd.Parameters("@Qt_De3").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtDe4) Then
               cmd.Parameters("@Qt_De4").Value = .QtDe4
            Else
               cmd.Parameters("@Qt_De4").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtDe5) Then
               cmd.Parameters("@Qt_De5").Value = .QtDe5
            Else
               cmd.Parameters("@Qt_De5").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtDiasPrazo) Then
               cmd.Parameters("@Qt_DiasPrazo").Value = .QtDiasPrazo
            Else
               cmd.Parameters("@Qt_DiasPrazo").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtFechamento1) Then
               cmd.Parameters("@Qt_Fechamento1").Value = .QtFechamento1
            Else
               cmd.Parameters("@Qt_Fechamento1").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtFechamento2) Then
               cmd.Parameters("@Qt_Fechamento2").Value = .QtFechamento2
            Else
               cmd.Parameters("@Qt_Fechamento2").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtFechamento3) Then
               cmd.Parameters("@Qt_Fechamento3").Value = .QtFechamento3
            Else
               cmd.Parameters("@Qt_Fechamento3").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtFechamento4) Then
               cmd.Parameters("@Qt_Fechamento4").Value = .QtFechamento4
            Else
               cmd.Parameters("@Qt_Fechamento4").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtFechamento5) Then
               cmd.Parameters("@Qt_Fechamento5").Value = .QtFechamento5
            Else
               cmd.Parameters("@Qt_Fechamento5").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtPagamento1) Then
               cmd.Parameters("@Qt_Pagamento1").Value = .QtPagamento1
            Else
               cmd.Parameters("@Qt_Pagamento1").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtPagamento2) Then
               cmd.Parameters("@Qt_Pagamento2").Value = .QtPagamento2
            Else
               cmd.Parameters("@Qt_Pagamento2").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtPagamento3) Then
               cmd.Parameters("@Qt_Pagamento3").Value = .QtPagamento3
            Else
               cmd.Parameters("@Qt_Pagamento3").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtPagamento4) Then
               cmd.Parameters("@Qt_Pagamento4").Value = .QtPagamento4
            Else
               cmd.Parameters("@Qt_Pagamento4").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtPagamento5) Then
               cmd.Parameters("@Qt_Pagamento5").Value = .QtPagamento5
            Else
               cmd.Parameters("@Qt_Pagamento5").Value = Convert.DBNull
            End If
        End With
        Try
            ' The row count is dropped, so a key pair that matches no row passes without any
            ' signal.
            cmd.ExecuteNonQuery()
        Catch excSql As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, excSql), excSql)
        Catch exc As Exception
            Throw exc
        End Try

    End Sub

#End Region

#Region "DELETE"

    ''' <summary>
    ''' Deletes the row with the given key pair. Unlike _incluir and _alterar, zero values are bound
    ''' as the number 0 and not as DBNull, so _excluir(BDados, 0, 7) targets a key of 0 rather than
    ''' NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdConPag As Integer, ByRef CdPessoaUsuaria As Integer) Implements IConPagDAL._excluir

        Dim cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdConPag, CdPessoaUsuaria)
        ' The parameters are declared in _consultarComandoExcluir and filled here. The names must
        ' match those in the delete text.
        cmd.Parameters("@Cd_ConPag").Value = CdConPag
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        Try
            cmd.ExecuteNonQuery()
        Catch excSql As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, excSql), excSql)
        Catch exc As Exception
            Throw exc
        End Try

    End Sub

#End Region

#Region "Existe"

    ''' <summary>
    ''' Reports whether a row exists for the nonzero key parts, using the same rule as _consultar: a
    ''' zero adds no parameter. The scalar result is turned into a string, and any nonempty text
    ''' counts as existing.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdConPag As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IConPagDAL._existe

        Dim SQLTexto As String = ConPagDALSQL._existeSQLSelect(CdConPag, CdPessoaUsuaria)
        Dim SQLCmdSelectExiste As SqlCommand = New SqlCommand(SQLTexto, DirectCast(BDados.Conexao, SqlConnection))
        Dim cdDevolvido As String

        If CdConPag <> 0 Then
             SQLCmdSelectExiste.Parameters.Add("@CdConPag", SqlDbType.Int)
             SQLCmdSelectExiste.Parameters("@CdConPag").Value = CdConPag
        End If
        If CdPessoaUsuaria <> 0 Then
             SQLCmdSelectExiste.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
             SQLCmdSelectExiste.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End If
        Try
            ' When the query returns no rows, ExecuteScalar returns Nothing. CStr keeps it as
            ' Nothing, and VB string comparison treats Nothing as equal to String.Empty, so the
            ' method returns False. A row whose first column converts to text such as "5" gives
            ' True.
            cdDevolvido = CStr(SQLCmdSelectExiste.ExecuteScalar())
            If cdDevolvido <> String.Empty Then
                Return True
            End If
            Return False
        Catch excSql As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(SQLCmdSelectExiste, excSql), excSql)
        Catch exc As Exception
            Throw exc
        End Try

    End Function

#End Region

#Region "ConsultarIdentificador"

    ''' <summary>
    ''' Runs the identifier query with no parameters and returns its scalar as an Integer. Whatever
    ''' that text computes, such as a next or current key, is decided entirely by
    ''' _consultarSQLSelectIdentificador.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IConPagDAL._consultarIdentificador

        Dim SQLTexto As String = ConPagDALSQL._consultarSQLSelectIdentificador

        Dim SQLCmdSelect As SqlCommand = New SqlCommand(SQLTexto, DirectCast(BDados.Conexao, SqlConnection))
        Try
            ' If the query yields no row, ExecuteScalar returns Nothing, and CInt(Nothing) gives
            ' 0.
            Return CInt(SQLCmdSelect.ExecuteScalar())
        Catch excSql As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(SQLCmdSelect, excSql), excSql)
        Catch exc As Exception
            Throw exc
        End Try

    End Function

#End Region

#Region "CheckSum"

    ''' <summary>
    ''' Returns the stored checksum number for the nonzero key parts, using the same
    ''' zero-means-no-parameter rule as the other selects. A DBNull result, for example a row whose
    ''' checksum was never set, is reported as 0.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdConPag As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements IConPagDAL._obterNoCheckSum

        Dim SQLTexto As String = ConPagDALSQL._obterNoCheckSumSQLSelect(CdConPag, CdPessoaUsuaria)
        Dim SQLCmdSelect As SqlCommand = New SqlCommand(SQLTexto, DirectCast(BDados.Conexao, SqlConnection))

        If CdConPag <> 0 Then
             SQLCmdSelect.Parameters.Add("@CdConPag", SqlDbType.Int)
             SQLCmdSelect.Parameters("@CdConPag").Value = CdConPag
        End If
        If CdPessoaUsuaria <> 0 Then
             SQLCmdSelect.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
             SQLCmdSelect.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End If
        Try
            ' ExecuteScalar appears twice, once for the DBNull test and once for the conversion,
            ' so the query runs twice on this path.
            If IsDBNull(SQLCmdSelect.ExecuteScalar) Then
                Return 0
            Else
                Return CInt(SQLCmdSelect.ExecuteScalar())
            End If
        Catch excSql As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(SQLCmdSelect, excSql), excSql)
        Catch exc As Exception
            Throw exc
        End Try

    End Function

    ''' <summary>
    ''' Recalculates the checksum of one record by running the update text from
    ''' _selectUpDateCheckSumDeRegistroPAFSQL. Only the two key parts of ConPagBO are used, and a
    ''' zero key part is sent as DBNull, matching how _incluir stored it. To keep the stored
    ''' checksum in step with the row, call this after a change to the record.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ConPagBO As ConPagBO) Implements IConPagDAL._atualizarCheckSumDeRegistroPAF

        ' The command already has @Cd_ConPag and @Cd_PessoaUsuaria declared, so only their values
        ' are set here.
        Dim cmd As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With ConPagBO
            If Not .CdConPag = Nothing Then
               cmd.Parameters("@Cd_ConPag").Value = .CdConPag
            Else
               cmd.Parameters("@Cd_ConPag").Value = Convert.DBNull
            End If
            If Not .CdPessoaUsuaria = Nothing Then
               cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
               cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
        End With
        Try
            cmd.ExecuteNonQuery()
        Catch excSql As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, excSql), excSql)
        Catch exc As Exception
            Throw exc
        End Try

    End Sub

    ''' <summary>
    ''' Recalculates the table-wide checksum with a parameterless command. Any per-row totals in
    ''' that text are read from the data as it stands when this runs, so the record checksums should
    ''' be refreshed first.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IConPagDAL._atualizarCheckSumDeTabelaPAF

        Dim cmd As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            cmd.ExecuteNonQuery()
        Catch excSql As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, excSql), excSql)
        Catch exc As Exception
            Throw exc
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the scalar from the table-validation query equals 0, and False for
    ''' any other number. The query must return a single number for this test to work.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IConPagDAL._validarCheckSumDeTabelaPAF

        Dim SQLTexto As String = ConPagDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim SQLCmdSelect As SqlCommand = New SqlCommand(SQLTexto, DirectCast(BDados.Conexao, SqlConnection))
        Dim paftrue As Boolean = False
        Try
            ' ExecuteScalar returns Object, and it is compared to 0 with late binding. A numeric
            ' result such as 0 or 3 is compared by value.
            If SQLCmdSelect.ExecuteScalar = 0 Then
                paftrue = True
            End If
            Return paftrue
        Catch excSql As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(SQLCmdSelect, excSql), excSql)
        Catch exc As Exception
            Throw exc
        End Try

    End Function

    ''' <summary>
    ''' Validates one record's checksum. The key parts come from ConPagBO, with zero sent as DBNull
    ''' as in the other object-based methods. The result is True only when the validation scalar
    ''' equals 0.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ConPagBO As ConPagBO) As Boolean Implements IConPagDAL._validarCheckSumDeRegistroPAF

        Dim SQLTexto As String = ConPagDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim SQLCmdSelect As SqlCommand = New SqlCommand(SQLTexto, DirectCast(BDados.Conexao, SqlConnection))
        ' A Boolean starts as False, so unless the scalar equals 0 the method returns False.
        Dim paftrue As Boolean
        ' The parameters are declared here and not by a helper. The name and source-column
        ' arguments follow the same pattern as the command builders below.
        SQLCmdSelect.Parameters.Add("@Cd_ConPag", SqlDbType.Int, 10, "Cd_ConPag")
        SQLCmdSelect.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        With ConPagBO
            If Not .CdConPag = Nothing Then
               SQLCmdSelect.Parameters("@Cd_ConPag").Value = .CdConPag
            Else
               SQLCmdSelect.Parameters("@Cd_ConPag").Value = Convert.DBNull
            End If
            If Not .CdPessoaUsuaria = Nothing Then
               SQLCmdSelect.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
               SQLCmdSelect.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
        End With
        Try
            If SQLCmdSelect.ExecuteScalar = 0 Then
                paftrue = True
            End If
            Return paftrue
        Catch excSql As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(SQLCmdSelect, excSql), excSql)
        Catch exc As Exception
            Throw exc
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Builds the insert command with one parameter for each ConPagBO field, named to match the
    ''' placeholders in _consultarSQLInsert. The returned command is unfilled; _incluir must set
    ''' every value before it runs. Adding a column requires a change here, in _incluir and in the
    ''' SQL text together.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        Dim SQLIncluir As String = ConPagDALSQL._consultarSQLInsert
        Dim IncluirCmd As SqlCommand = New SqlCommand(SQLIncluir, DirectCast(conexao, SqlConnection))

        ' The fourth argument is the source column, used when a DataAdapter maps DataRow values.
        ' Here values are set directly, so it serves only as a name. SqlClient ignores the size
        ' for fixed-length types such as Int and Bit, so the 10 and 6 have no effect.
        IncluirCmd.Parameters.Add("@Cd_ConPag", SqlDbType.Int, 10, "Cd_ConPag")
        IncluirCmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        IncluirCmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        IncluirCmd.Parameters.Add("@No_TipoFaturamento", SqlDbType.Int, 10, "No_TipoFaturamento")
        IncluirCmd.Parameters.Add("@Qt_A1", SqlDbType.Int, 10, "Qt_A1")
        IncluirCmd.Parameters.Add("@Qt_A2", SqlDbType.Int, 10, "Qt_A2")
        IncluirCmd.Parameters.Add("@Qt_A3", SqlDbType.Int, 10, "Qt_A3")
        IncluirCmd.Parameters.Add("@Qt_A4", SqlDbType.Int, 10, "Qt_A4")
        IncluirCmd.Parameters.Add("@Qt_A5", SqlDbType.Int, 10, "Qt_A5")
        IncluirCmd.Parameters.Add("@Qt_De1", SqlDbType.Int, 10, "Qt_De1")
        IncluirCmd.Parameters.Add("@Qt_De2", SqlDbType.Int, 10, "Qt_De2")
        IncluirCmd.Parameters.Add("@Qt_De3", SqlDbType.Int, 10, "Qt_De3")
        IncluirCmd.Parameters.Add("@Qt_De4", SqlDbType.Int, 10, "Qt_De4")
        IncluirCmd.Parameters.Add("@Qt_De5", SqlDbType.Int, 10, "Qt_De5")
        IncluirCmd.Parameters.Add("@Qt_DiasPrazo", SqlDbType.Int, 10, "Qt_DiasPrazo")
        IncluirCmd.Parameters.Add("@Qt_Fechamento1", SqlDbType.Int, 10, "Qt_Fechamento1")
        IncluirCmd.Parameters.Add("@Qt_Fechamento2", SqlDbType.Int, 10, "Qt_Fechamento2")
        IncluirCmd.Parameters.Add("@Qt_Fechamento3", SqlDbType.Int, 10, "Qt_Fechamento3")
        IncluirCmd.Parameters.Add("@Qt_Fechamento4", SqlDbType.Int, 10, "Qt_Fechamento4")
        IncluirCmd.Parameters.Add("@Qt_Fechamento5", SqlDbType.Int, 10, "Qt_Fechamento5")
        IncluirCmd.Parameters.Add("@Qt_Pagamento1", SqlDbType.Int, 10, "Qt_Pagamento1")
        IncluirCmd.Parameters.Add("@Qt_Pagamento2", SqlDbType.Int, 10, "Qt_Pagamento2")
        IncluirCmd.Parameters.Add("@Qt_Pagamento3", SqlDbType.Int, 10, "Qt_Pagamento3")
        IncluirCmd.Parameters.Add("@Qt_Pagamento4", SqlDbType.Int, 10, "Qt_Pagamento4")
        IncluirCmd.Parameters.Add("@Qt_Pagamento5", SqlDbType.Int, 10, "Qt_Pagamento5")

        Return IncluirCmd

    End Function

    ''' <summary>
    ''' Builds the update command with the same 25 parameters as the insert command, matching the
    ''' placeholders in _consultarSQLUpdate. The two lists are kept separately, so a column added to
    ''' one has to be added to the other and to the matching fill method.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        Dim SQLAlterar As String = ConPagDALSQL._consultarSQLUpdate
        Dim AlterarCmd As SqlCommand = New SqlCommand(SQLAlterar, DirectCast(conexao, SqlConnection))

        AlterarCmd.Parameters.Add("@Cd_ConPag", SqlDbType.Int, 10, "Cd_ConPag")
        AlterarCmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        AlterarCmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        AlterarCmd.Parameters.Add("@No_TipoFaturamento", SqlDbType.Int, 10, "No_TipoFaturamento")
        AlterarCmd.Parameters.Add("@Qt_A1", SqlDbType.Int, 10, "Qt_A1")
        AlterarCmd.Parameters.Add("@Qt_A2", SqlDbType.Int, 10, "Qt_A2")
        AlterarCmd.Parameters.Add("@Qt_A3", SqlDbType.Int, 10, "Qt_A3")
        AlterarCmd.Parameters.Add("@Qt_A4", SqlDbType.Int, 10, "Qt_A4")
        AlterarCmd.Parameters.Add("@Qt_A5", SqlDbType.Int, 10, "Qt_A5")
        AlterarCmd.Parameters.Add("@Qt_De1", SqlDbType.Int, 10, "Qt_De1")
        AlterarCmd.Parameters.Add("@Qt_De2", SqlDbType.Int, 10, "Qt_De2")
        AlterarCmd.Parameters.Add("@Qt_De3", SqlDbType.Int, 10, "Qt_De3")
        AlterarCmd.Parameters.Add("@Qt_De4", SqlDbType.Int, 10, "Qt_De4")
        AlterarCmd.Parameters.Add("@Qt_De5", SqlDbType.Int, 10, "Qt_De5")
        AlterarCmd.Parameters.Add("@Qt_DiasPrazo", SqlDbType.Int, 10, "Qt_DiasPrazo")
        AlterarCmd.Parameters.Add("@Qt_Fechamento1", SqlDbType.Int, 10, "Qt_Fechamento1")
        AlterarCmd.Parameters.Add("@Qt_Fechamento2", SqlDbType.Int, 10, "Qt_Fechamento2")
        AlterarCmd.Parameters.Add("@Qt_Fechamento3", SqlDbType.Int, 10, "Qt_Fechamento3")
        AlterarCmd.Parameters.Add("@Qt_Fechamento4", SqlDbType.Int, 10, "Qt_Fechamento4")
        AlterarCmd.Parameters.Add("@Qt_Fechamento5", SqlDbType.Int, 10, "Qt_Fechamento5")
        AlterarCmd.Parameters.Add("@Qt_Pagamento1", SqlDbType.Int, 10, "Qt_Pagamento1")
        AlterarCmd.Parameters.Add("@Qt_Pagamento2", SqlDbType.Int, 10, "Qt_Pagamento2")
        AlterarCmd.Parameters.Add("@Qt_Pagamento3", SqlDbType.Int, 10, "Qt_Pagamento3")
        AlterarCmd.Parameters.Add("@Qt_Pagamento4", SqlDbType.Int, 10, "Qt_Pagamento4")
        AlterarCmd.Parameters.Add("@Qt_Pagamento5", SqlDbType.Int, 10, "Qt_Pagamento5")

        Return AlterarCmd

    End Function

#Region "DELETE   - ConsultarTexto"

    ''' <summary>
    ''' Builds the delete command with only the two key parameters, left without values. _excluir
    ''' fills them, so the key arguments in this signature do not affect the command.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdConPag As Integer, ByRef CdPessoaUsuaria As Integer) As DbCommand

        Dim SQLDeletar As String = ConPagDALSQL._consultarSQLDelete
        Dim ExcluirCmd As SqlCommand = New SqlCommand(SQLDeletar, DirectCast(conexao, SqlConnection))

        ExcluirCmd.Parameters.Add("@Cd_ConPag", SqlDbType.Int, 10, "Cd_ConPag")
        ExcluirCmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Return ExcluirCmd

    End Function

#End Region

#Region "CheckSum - ConsultarTexto"

    ''' <summary>
    ''' Builds the per-record checksum update command with the two key parameters declared but
    ''' empty. _atualizarCheckSumDeRegistroPAF sets their values from ConPagBO before running it.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand

        Dim SQLCheckSumDeRegistroPAF As String = ConPagDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim ObterCheckSumDeRegistroPAFCmd As SqlCommand = New SqlCommand(SQLCheckSumDeRegistroPAF, DirectCast(conexao, SqlConnection))

        ObterCheckSumDeRegistroPAFCmd.Parameters.Add("@Cd_ConPag", SqlDbType.Int, 10, "Cd_ConPag")
        ObterCheckSumDeRegistroPAFCmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        Return ObterCheckSumDeRegistroPAFCmd

    End Function

    ''' <summary>
    ''' Builds the table-wide checksum update command. The text needs no parameters, so the command
    ''' is returned as built and _atualizarCheckSumDeTabelaPAF runs it directly.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand

        Dim SQLCheckSumDeRegistroPAF As String = ConPagDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim ObterCheckSumDeRegistroPAFCmd As SqlCommand = New SqlCommand(SQLCheckSumDeRegistroPAF, DirectCast(conexao, SqlConnection))

        Return ObterCheckSumDeRegistroPAFCmd

    End Function
#End Region

End Class
