' Reads and writes cash-flow entry rows in SQL Server through the ILancamentoFluxoCaixaDAL
' contract. Each method gets its SQL text from a matching builder function, such as
' _consultarSQLSelect or _consultarSQLInsert, and binds values onto a SqlCommand over
' BDados.Conexao. Query methods return an open DbDataReader or a scalar. The insert, update and
' delete paths take a pre-declared command from the _consultarComando helpers and fill in its
' parameters. Every method wraps a SqlException in ExecuteSqlException. The connection is never
' opened or closed here, so callers must open it first and manage any reader they get back.
Imports BriviLio.Valor.Controlador
Imports BriviLio.Valor.LancamentoFluxoCaixaDALSQL
Imports BriviLio.Valor.Comum
Imports System.Data.SqlClient

''' <summary>
''' The class keeps no fields. Every call works only from its arguments and the BancoDeDados passed
''' in, so one instance can serve any number of calls.
''' </summary>
Public Class LancamentoFluxoCaixaDALSqlServer
    Implements ILancamentoFluxoCaixaDAL

    ''' <summary>
    ''' Zero, or Nothing for the dates, means "no filter" for every argument. The same arguments go
    ''' to _consultarSQLSelect, which has to emit a condition only for the nonzero ones, because
    ''' this method adds a parameter only for those. If a clause names a parameter that is left out
    ''' here, SQL Server rejects the statement and the error comes back as ExecuteSqlException. A
    ''' real code of 0 therefore cannot be searched for.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdContaGerencial As Integer = 0,
                                                              Optional ByVal CdLancamentoFluxoCaixa As Integer = 0,
                                                              Optional ByVal CdPessoaUsuaria As Integer = 0,
                                                              Optional ByVal CdTipoLancamentoFluxoCaixa As Integer = 0,
                                                              Optional ByVal DtLancamentoFluxoCaixaInicial As Date = Nothing,
                                                              Optional ByVal DtLancamentoFluxoCaixaFinal As Date = Nothing,
                                                              Optional ByVal NoLancamentoCaixaGeral As Integer = 0,
                                                              Optional ByVal NoLanCcBancaria As Integer = 0,
                                                              Optional ByVal NoOrigemLancamentoFluxoCaixa As Integer = 0) As System.Data.Common.DbDataReader Implements ILancamentoFluxoCaixaDAL._consultar

        Dim _SQLSelect As String = _consultarSQLSelect(CdContaGerencial, CdLancamentoFluxoCaixa, CdPessoaUsuaria, CdTipoLancamentoFluxoCaixa, DtLancamentoFluxoCaixaInicial, DtLancamentoFluxoCaixaFinal, NoLancamentoCaixaGeral, NoLanCcBancaria, NoOrigemLancamentoFluxoCaixa)
        ' Filter parameters use names without underscores, such as @CdContaGerencial. The insert,
        ' update and delete commands use @Cd_ names, so the SQL from the two kinds of builders is
        ' not interchangeable.
        Dim cmmLancamentoFluxoCaixa As New SqlCommand(_SQLSelect, BDados.Conexao)

        If CdContaGerencial <> 0 Then
            With cmmLancamentoFluxoCaixa
                .Parameters.Add("@CdContaGerencial", SqlDbType.Int)
                .Parameters("@CdContaGerencial").Value = CdContaGerencial
            End With
        End If

        If CdLancamentoFluxoCaixa <> 0 Then
            With cmmLancamentoFluxoCaixa
                .Parameters.Add("@CdLancamentoFluxoCaixa", SqlDbType.Int)
                .Parameters("@CdLancamentoFluxoCaixa").Value = CdLancamentoFluxoCaixa
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmmLancamentoFluxoCaixa
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoLancamentoFluxoCaixa <> 0 Then
            With cmmLancamentoFluxoCaixa
                .Parameters.Add("@CdTipoLancamentoFluxoCaixa", SqlDbType.Int)
                .Parameters("@CdTipoLancamentoFluxoCaixa").Value = CdTipoLancamentoFluxoCaixa
            End With
        End If

        ' The date range is bound only when both ends are set. A Date compared with Nothing is
        ' compared with Date.MinValue, so if Inicial is set and Final is left at its default,
        ' neither parameter is added. The builder receives the same half-filled pair and must
        ' decide the SQL to match.
        If Not DtLancamentoFluxoCaixaInicial = Nothing And Not DtLancamentoFluxoCaixaFinal = Nothing Then
            With cmmLancamentoFluxoCaixa
                .Parameters.Add("@DtLancamentoFluxoCaixaInicial", SqlDbType.DateTime)
                .Parameters.Add("@DtLancamentoFluxoCaixaFinal", SqlDbType.DateTime)
                .Parameters("@DtLancamentoFluxoCaixaInicial").Value = DtLancamentoFluxoCaixaInicial
                .Parameters("@DtLancamentoFluxoCaixaFinal").Value = DtLancamentoFluxoCaixaFinal
            End With
        End If

        If NoLancamentoCaixaGeral <> 0 Then
            With cmmLancamentoFluxoCaixa
                .Parameters.Add("@NoLancamentoCaixaGeral", SqlDbType.Int)
                .Parameters("@NoLancamentoCaixaGeral").Value = NoLancamentoCaixaGeral
            End With
        End If

        If NoLanCcBancaria <> 0 Then
            With cmmLancamentoFluxoCaixa
                .Parameters.Add("@NoLanCcBancaria", SqlDbType.Int)
                .Parameters("@NoLanCcBancaria").Value = NoLanCcBancaria
            End With
        End If

        If NoOrigemLancamentoFluxoCaixa <> 0 Then
            With cmmLancamentoFluxoCaixa
                .Parameters.Add("@NoOrigemLancamentoFluxoCaixa", SqlDbType.Int)
                .Parameters("@NoOrigemLancamentoFluxoCaixa").Value = NoOrigemLancamentoFluxoCaixa
            End With
        End If

        ' The reader goes to the caller still open. The caller must close it before another
        ' command runs on the same connection, unless that connection allows multiple active
        ' result sets.
        Try
            Return cmmLancamentoFluxoCaixa.ExecuteReader()
        Catch ex As SqlException
            ' Builds the message text with MergeSqlEParametro from this command and the exception.
            ' The original SqlException is kept as the inner exception, so callers can still
            ' inspect it.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmmLancamentoFluxoCaixa, ex), ex)
        Catch ex As Exception
            ' Any other failure, such as running on a closed connection, passes out with its type
            ' unchanged.
            Throw ex
        End Try

    End Function 'Consultar

    ''' <summary>
    ''' Fetches rows by entry code and user. As in _consultar, a zero argument gets no parameter, so
    ''' _obterSQLSelect has to leave that condition out. The ByRef arguments are only read and never
    ''' written back, and the returned reader stays open for the caller.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdLancamentoFluxoCaixa As Integer, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader Implements ILancamentoFluxoCaixaDAL._obter
        Dim _SQLSelect As String = _obterSQLSelect(CdLancamentoFluxoCaixa, CdPessoaUsuaria)
        Dim cmmLancamentoFluxoCaixa As New SqlCommand(_SQLSelect, BDados.Conexao)

        If CdLancamentoFluxoCaixa <> 0 Then
            With cmmLancamentoFluxoCaixa
                .Parameters.Add("@CdLancamentoFluxoCaixa", SqlDbType.Int)
                .Parameters("@CdLancamentoFluxoCaixa").Value = CdLancamentoFluxoCaixa
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmmLancamentoFluxoCaixa
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Return cmmLancamentoFluxoCaixa.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmmLancamentoFluxoCaixa, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Saves a new entry by copying each BO property into the command prepared by
    ''' _consultarComandoIncluir and running it once. Nothing is read back, so this method returns
    ''' no value the database may generate.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef LancamentoFluxoCaixaBO As LancamentoFluxoCaixaBO) Implements ILancamentoFluxoCaixaDAL._incluir
        ' The command already holds all ten parameters. The names used below must match those
        ' declared in _consultarComandoIncluir exactly, or the lookup by name throws before
        ' anything runs.
        Dim cmm As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With LancamentoFluxoCaixaBO
            ' For the integer codes and the date, zero or the default date is sent as NULL. For
            ' example, CdContaGerencial = 0 stores NULL rather than 0.
            If Not .CdContaGerencial = 0 Then cmm.Parameters("@Cd_ContaGerencial").Value = .CdContaGerencial Else cmm.Parameters("@Cd_ContaGerencial").Value = Convert.DBNull
            If Not .CdLancamentoFluxoCaixa = 0 Then cmm.Parameters("@Cd_LancamentoFluxoCaixa").Value = .CdLancamentoFluxoCaixa Else cmm.Parameters("@Cd_LancamentoFluxoCaixa").Value = Convert.DBNull
            If Not .CdPessoaUsuaria = 0 Then cmm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else cmm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            If Not .CdTipoLancamentoFluxoCaixa = 0 Then cmm.Parameters("@Cd_TipoLancamentoFluxoCaixa").Value = .CdTipoLancamentoFluxoCaixa Else cmm.Parameters("@Cd_TipoLancamentoFluxoCaixa").Value = Convert.DBNull
            If Not .DtLancamentoFluxoCaixa = Nothing Then cmm.Parameters("@Dt_LancamentoFluxoCaixa").Value = .DtLancamentoFluxoCaixa Else cmm.Parameters("@Dt_LancamentoFluxoCaixa").Value = Convert.DBNull
            ' This field, NoOrigemLancamentoFluxoCaixa and VlLancamentoFluxoCaixa are tested with
            ' IsDBNull instead of against zero. False, 0 or 0.00 is written as a real value, and
            ' only a DBNull property becomes NULL.
            If Not IsDBNull(.IcSincronizado) Then cmm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else cmm.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            If Not .NoLancamentoCaixaGeral = 0 Then cmm.Parameters("@No_LancamentoCaixaGeral").Value = .NoLancamentoCaixaGeral Else cmm.Parameters("@No_LancamentoCaixaGeral").Value = Convert.DBNull
            If Not .NoLanCcBancaria = 0 Then cmm.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria Else cmm.Parameters("@No_LanCcBancaria").Value = Convert.DBNull
            If Not IsDBNull(.NoOrigemLancamentoFluxoCaixa) Then cmm.Parameters("@No_OrigemLancamentoFluxoCaixa").Value = .NoOrigemLancamentoFluxoCaixa Else cmm.Parameters("@No_OrigemLancamentoFluxoCaixa").Value = Convert.DBNull
            If Not IsDBNull(.VlLancamentoFluxoCaixa) Then cmm.Parameters("@Vl_LancamentoFluxoCaixa").Value = .VlLancamentoFluxoCaixa Else cmm.Parameters("@Vl_LancamentoFluxoCaixa").Value = Convert.DBNull
        End With

        Try
            ' The affected-row count from ExecuteNonQuery is discarded, so an insert that touches
            ' no row is not reported.
            cmm.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub 'Incluir

    ''' <summary>
    ''' Updates an entry with the same property-to-parameter mapping as _incluir, on the command
    ''' from _consultarComandoAtualizar. A change to one mapping needs the same change in the other.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef LancamentoFluxoCaixaBO As LancamentoFluxoCaixaBO) Implements ILancamentoFluxoCaixaDAL._alterar
        Dim cmm As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With LancamentoFluxoCaixaBO
            ' The row that changes depends on how _consultarSQLUpdate uses
            ' @Cd_LancamentoFluxoCaixa and @Cd_PessoaUsuaria. A zero key becomes NULL here, and if
            ' the SQL compares it with =, no row matches, so the update changes nothing and raises
            ' no error.
            If Not .CdContaGerencial = 0 Then cmm.Parameters("@Cd_ContaGerencial").Value = .CdContaGerencial Else cmm.Parameters("@Cd_ContaGerencial").Value = Convert.DBNull
            If Not .CdLancamentoFluxoCaixa = 0 Then cmm.Parameters("@Cd_LancamentoFluxoCaixa").Value = .CdLancamentoFluxoCaixa Else cmm.Parameters("@Cd_LancamentoFluxoCaixa").Value = Convert.DBNull
            If Not .CdPessoaUsuaria = 0 Then cmm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else cmm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            If Not .CdTipoLancamentoFluxoCaixa = 0 Then cmm.Parameters("@Cd_TipoLancamentoFluxoCaixa").Value = .CdTipoLancamentoFluxoCaixa Else cmm.Parameters("@Cd_TipoLancamentoFluxoCaixa").Value = Convert.DBNull
            If Not .DtLancamentoFluxoCaixa = Nothing Then cmm.Parameters("@Dt_LancamentoFluxoCaixa").Value = .DtLancamentoFluxoCaixa Else cmm.Parameters("@Dt_LancamentoFluxoCaixa").Value = Convert.DBNull
            If Not IsDBNull(.IcSincronizado) Then cmm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else cmm.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            If Not .NoLancamentoCaixaGeral = 0 Then cmm.Parameters("@No_LancamentoCaixaGeral").Value = .NoLancamentoCaixaGeral Else cmm.Parameters("@No_LancamentoCaixaGeral").Value = Convert.DBNull
            If Not .NoLanCcBancaria = 0 Then cmm.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria Else cmm.Parameters("@No_LanCcBancaria").Value = Convert.DBNull
            If Not IsDBNull(.NoOrigemLancamentoFluxoCaixa) Then cmm.Parameters("@No_OrigemLancamentoFluxoCaixa").Value = .NoOrigemLancamentoFluxoCaixa Else cmm.Parameters("@No_OrigemLancamentoFluxoCaixa").Value = Convert.DBNull
            If Not IsDBNull(.VlLancamentoFluxoCaixa) Then cmm.Parameters("@Vl_LancamentoFluxoCaixa").Value = .VlLancamentoFluxoCaixa Else cmm.Parameters("@Vl_LancamentoFluxoCaixa").Value = Convert.DBNull
        End With

        Try
            ' As with the insert, the affected-row count is ignored.
            cmm.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub 'Alterar

    ''' <summary>
    ''' Deletes by entry code and user. Unlike the other methods, this one binds both values even
    ''' when they are zero, so 0 reaches the SQL as 0, not as NULL or as a dropped condition.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdLancamentoFluxoCaixa As Integer, ByRef CdPessoaUsuaria As Integer) Implements ILancamentoFluxoCaixaDAL._excluir
        ' _consultarComandoExcluir receives the two keys but only declares the parameters. The
        ' values are set on the next two lines.
        Dim cmm As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdLancamentoFluxoCaixa, CdPessoaUsuaria)
        cmm.Parameters("@Cd_LancamentoFluxoCaixa").Value = CdLancamentoFluxoCaixa
        cmm.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        Try
            cmm.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub 'Excluir

    ''' <summary>
    ''' Checks existence by running _existeSQLSelect, binding each key only when it is nonzero, as
    ''' in _obter.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdLancamentoFluxoCaixa As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements ILancamentoFluxoCaixaDAL._existe
        Dim _SQLSelect As String = _existeSQLSelect(CdLancamentoFluxoCaixa, CdPessoaUsuaria)
        Dim cmmLancamentoFluxoCaixa As New SqlCommand(_SQLSelect, BDados.Conexao)

        If CdLancamentoFluxoCaixa <> 0 Then
            With cmmLancamentoFluxoCaixa
                .Parameters.Add("@CdLancamentoFluxoCaixa", SqlDbType.Int)
                .Parameters("@CdLancamentoFluxoCaixa").Value = CdLancamentoFluxoCaixa
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmmLancamentoFluxoCaixa
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Dim existe As String

        Try
            ' ExecuteScalar returns the first column of the first row. With no row it returns
            ' Nothing, which converts to a Nothing String that VB treats as equal to String.Empty,
            ' so the method returns False. A first value of 1 converts to "1" and gives True. A
            ' DBNull first value cannot be converted to String, so it leaves as an
            ' InvalidCastException through the general Catch.
            existe = CType(cmmLancamentoFluxoCaixa.ExecuteScalar(), String)
            If Not existe = String.Empty Then Return True Else Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmmLancamentoFluxoCaixa, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function 'Existe

    ''' <summary>
    ''' Returns the single Integer produced by _consultarSQLSelectIdentificador. No parameters are
    ''' bound, so the result depends only on that SQL and the table contents.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ILancamentoFluxoCaixaDAL._consultarIdentificador
        Dim _SQLSelect As String = _consultarSQLSelectIdentificador()
        Dim cmmLancamentoFluxoCaixa As New SqlCommand(_SQLSelect, BDados.Conexao)

        Try
            ' An empty result (Nothing) converts to 0. A DBNull result cannot be converted to
            ' Integer and raises InvalidCastException through the general Catch.
            Return CType(cmmLancamentoFluxoCaixa.ExecuteScalar(), Integer)
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmmLancamentoFluxoCaixa, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function 'ConsultarIdentificador

    ''' <summary>
    ''' Reads the checksum value for one entry, binding the entry code and user only when nonzero,
    ''' as in _obter.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdLancamentoFluxoCaixa As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements ILancamentoFluxoCaixaDAL._obterNoCheckSum
        Dim _SQLSelect As String = _obterNoCheckSumSQLSelect(CdLancamentoFluxoCaixa, CdPessoaUsuaria)
        Dim cmmLancamentoFluxoCaixa As New SqlCommand(_SQLSelect, BDados.Conexao)

        If Not CdLancamentoFluxoCaixa = 0 Then
            With cmmLancamentoFluxoCaixa
                .Parameters.Add("@CdLancamentoFluxoCaixa", SqlDbType.Int)
                .Parameters("@CdLancamentoFluxoCaixa").Value = CdLancamentoFluxoCaixa
            End With
        End If

        If Not CdPessoaUsuaria = 0 Then
            With cmmLancamentoFluxoCaixa
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' The query runs once to test for DBNull and, if the value is not null, runs a second
            ' time to read it, so the two reads can differ if the row changes in between. A NULL
            ' result gives 0. No row at all also gives 0, because Nothing converts to Integer 0.
            If IsDBNull(cmmLancamentoFluxoCaixa.ExecuteScalar()) Then Return 0 Else Return CType(cmmLancamentoFluxoCaixa.ExecuteScalar(), Integer)
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmmLancamentoFluxoCaixa, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function 'ObterNoCheckSum

    ''' <summary>
    ''' Runs the summary report query. Unlike the lookups, this method always binds all four values,
    ''' so a user of 0 or an empty serial still reaches the SQL as a value. The same values also go
    ''' to _consultarPosicaoFinanceiraSinteticaSQL, so they can shape the SQL text as well.
    ''' </summary>
    Private Function _consultarPosicaoFinanceiraSintetica(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DsSerieHD As String, DtInicial As Date, DtFinal As Date) As System.Data.Common.DbDataReader Implements ILancamentoFluxoCaixaDAL._consultarPosicaoFinanceiraSintetica

        Dim _SQLSelect As String = _consultarPosicaoFinanceiraSinteticaSQL(CdPessoaUsuaria, DsSerieHD, DtInicial, DtFinal)
        Dim cmmLancamentoFluxoCaixa As New SqlCommand(_SQLSelect, BDados.Conexao)

        With cmmLancamentoFluxoCaixa
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmmLancamentoFluxoCaixa
            ' The VarChar parameter is added without a size, so the provider sizes it from the
            ' string it is given.
            .Parameters.Add("@DsSerieHD", SqlDbType.VarChar)
            .Parameters("@DsSerieHD").Value = DsSerieHD
        End With

        With cmmLancamentoFluxoCaixa
            ' SqlDbType.Date sends only the calendar part, so any time of day in DtInicial or
            ' DtFinal is dropped before the SQL sees it. This differs from the DateTime range used
            ' in _consultar.
            .Parameters.Add("@DtInicial", SqlDbType.Date)
            .Parameters("@DtInicial").Value = DtInicial
        End With

        With cmmLancamentoFluxoCaixa
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            Return cmmLancamentoFluxoCaixa.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmmLancamentoFluxoCaixa, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Runs the detail report for one group and item. DsSerieHD, NoGrupo and NoItem are always
    ''' bound, including 0, and are also passed to _consultarPosicaoFinanceiraAnaliticaSQL. The
    ''' reader stays open for the caller.
    ''' </summary>
    Private Function _consultarPosicaoFinanceiraAnalitica(ByRef BDados As BancoDeDados, DsSerieHD As String, NoGrupo As Integer, NoItem As Integer) As System.Data.Common.DbDataReader Implements ILancamentoFluxoCaixaDAL._consultarPosicaoFinanceiraAnalitica
        Dim _SQLSelect As String = _consultarPosicaoFinanceiraAnaliticaSQL(DsSerieHD, NoGrupo, NoItem)
        Dim cmmLancamentoFluxoCaixa As New SqlCommand(_SQLSelect, BDados.Conexao)

        With cmmLancamentoFluxoCaixa
            .Parameters.Add("@DsSerieHD", SqlDbType.VarChar)
            .Parameters("@DsSerieHD").Value = DsSerieHD
        End With

        With cmmLancamentoFluxoCaixa
            .Parameters.Add("@NoGrupo", SqlDbType.Int)
            .Parameters("@NoGrupo").Value = NoGrupo
        End With

        With cmmLancamentoFluxoCaixa
            .Parameters.Add("@NoItem", SqlDbType.Int)
            .Parameters("@NoItem").Value = NoItem
        End With

        Try
            Return cmmLancamentoFluxoCaixa.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmmLancamentoFluxoCaixa, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Runs the generation statement for one user and returns no rows. Only CdPessoaUsuaria is
    ''' bound as a parameter. DsLanCcBancaria reaches the database only through the SQL text
    ''' returned by _gerarLancamentoFluxoDeCaixaSQL, so its content becomes part of the statement
    ''' itself.
    ''' </summary>
    Private Sub _gerarLancamentoFluxoDeCaixa(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DsLanCcBancaria As String) Implements ILancamentoFluxoCaixaDAL._gerarLancamentoFluxoDeCaixa

        Dim _SQLSelect As String = _gerarLancamentoFluxoDeCaixaSQL(DsLanCcBancaria)
        Dim cmmLancamentoFluxoCaixa As New SqlCommand(_SQLSelect, BDados.Conexao)

        With cmmLancamentoFluxoCaixa
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        Try
            ' The affected-row count is discarded, so callers cannot tell from this method how
            ' many entries were generated.
            cmmLancamentoFluxoCaixa.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmmLancamentoFluxoCaixa, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Builds the insert command with all ten parameters declared but no values; _incluir fills the
    ''' values afterwards. Each parameter also names a source column, which a DataAdapter would use
    ''' to take values from a DataRow, but here the values are set directly.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim _SQLInsert As String = _consultarSQLInsert()
        Dim cmmLancamentoFluxoCaixa As New SqlCommand(_SQLInsert, conexao)

        ' For fixed-length types such as Int, DateTime and Bit, the size argument (10 or 6) does
        ' not change what is sent. The parameter names must match the placeholders in the text
        ' from _consultarSQLInsert.
        cmmLancamentoFluxoCaixa.Parameters.Add("@Cd_ContaGerencial", SqlDbType.Int, 10, "Cd_ContaGerencial")
        cmmLancamentoFluxoCaixa.Parameters.Add("@Cd_LancamentoFluxoCaixa", SqlDbType.Int, 10, "Cd_LancamentoFluxoCaixa")
        cmmLancamentoFluxoCaixa.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmmLancamentoFluxoCaixa.Parameters.Add("@Cd_TipoLancamentoFluxoCaixa", SqlDbType.Int, 10, "Cd_TipoLancamentoFluxoCaixa")
        cmmLancamentoFluxoCaixa.Parameters.Add("@Dt_LancamentoFluxoCaixa", SqlDbType.DateTime, 10, "Dt_LancamentoFluxoCaixa")
        cmmLancamentoFluxoCaixa.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmmLancamentoFluxoCaixa.Parameters.Add("@No_LancamentoCaixaGeral", SqlDbType.Int, 10, "No_LancamentoCaixaGeral")
        cmmLancamentoFluxoCaixa.Parameters.Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")
        cmmLancamentoFluxoCaixa.Parameters.Add("@No_OrigemLancamentoFluxoCaixa", SqlDbType.Int, 10, "No_OrigemLancamentoFluxoCaixa")
        cmmLancamentoFluxoCaixa.Parameters.Add("@Vl_LancamentoFluxoCaixa", SqlDbType.Decimal, 15, "Vl_LancamentoFluxoCaixa")

        Return cmmLancamentoFluxoCaixa

    End Function 'GetInsertCommand

    ''' <summary>
    ''' Declares the same parameter list as _consultarComandoIncluir, but over the text from
    ''' _consultarSQLUpdate. _alterar relies on every name below being present.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim _SQLUpdate As String = _consultarSQLUpdate()
        Dim cmmLancamentoFluxoCaixa As New SqlCommand(_SQLUpdate, conexao)

        cmmLancamentoFluxoCaixa.Parameters.Add("@Cd_ContaGerencial", SqlDbType.Int, 10, "Cd_ContaGerencial")
        cmmLancamentoFluxoCaixa.Parameters.Add("@Cd_LancamentoFluxoCaixa", SqlDbType.Int, 10, "Cd_LancamentoFluxoCaixa")
        cmmLancamentoFluxoCaixa.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmmLancamentoFluxoCaixa.Parameters.Add("@Cd_TipoLancamentoFluxoCaixa", SqlDbType.Int, 10, "Cd_TipoLancamentoFluxoCaixa")
        cmmLancamentoFluxoCaixa.Parameters.Add("@Dt_LancamentoFluxoCaixa", SqlDbType.DateTime, 10, "Dt_LancamentoFluxoCaixa")
        cmmLancamentoFluxoCaixa.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmmLancamentoFluxoCaixa.Parameters.Add("@No_LancamentoCaixaGeral", SqlDbType.Int, 10, "No_LancamentoCaixaGeral")
        cmmLancamentoFluxoCaixa.Parameters.Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")
        cmmLancamentoFluxoCaixa.Parameters.Add("@No_OrigemLancamentoFluxoCaixa", SqlDbType.Int, 10, "No_OrigemLancamentoFluxoCaixa")
        cmmLancamentoFluxoCaixa.Parameters.Add("@Vl_LancamentoFluxoCaixa", SqlDbType.Decimal, 15, "Vl_LancamentoFluxoCaixa")

        Return cmmLancamentoFluxoCaixa

    End Function 'GetUpdateCommand

    ''' <summary>
    ''' The two key arguments are accepted but not read. Only the parameters are declared here, and
    ''' _excluir assigns their values.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdLancamentoFluxoCaixa As Integer, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbCommand

        Dim _SQLDelete As String = _consultarSQLDelete()
        Dim cmmLancamentoFluxoCaixa As New SqlCommand(_SQLDelete, conexao)

        cmmLancamentoFluxoCaixa.Parameters.Add("@Cd_LancamentoFluxoCaixa", SqlDbType.Int, 10, "Cd_LancamentoFluxoCaixa")
        cmmLancamentoFluxoCaixa.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        Return cmmLancamentoFluxoCaixa

    End Function

End Class
