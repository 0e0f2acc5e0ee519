' Reads and writes work-schedule rows keyed by the pair CdHorarioTrabalho and CdPessoaUsuaria on
' SQL Server, implementing IHorarioTrabalhoDAL. Each method takes its SQL text from
' HorarioTrabalhoDALSQL, builds a SqlCommand on BDados.Conexao, binds values and executes it, so
' the connection must be open before any call. Insert, update, delete and the per-record checksum
' update get a command whose parameters are declared by a private factory function, and the
' calling method then fills in the values. Zero codes and default dates count as absent: filters
' skip the parameter and writes send DBNull. A SqlException is rethrown as ExecuteSqlException
' carrying text merged from the command and the error.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor

Public Class HorarioTrabalhoDALSqlServer
    Implements IHorarioTrabalhoDAL
    ''' <summary>
    ''' Opens a reader over the rows matching the optional filters. The caller owns the returned
    ''' reader and must close it, because the connection stays tied to it until then.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdHorarioTrabalho As Int32 = Nothing, Optional ByVal CdPessoaUsuaria As Int32 = Nothing) As System.Data.Common.DbDataReader Implements IHorarioTrabalhoDAL._consultar
        ' Both codes also go to the SQL builder, so the text it returns decides which placeholders
        ' appear. The names bound below (no underscore) must match that text.
        Dim mySelectQuery As String = HorarioTrabalhoDALSQL._consultarSQLSelect(CdHorarioTrabalho, CdPessoaUsuaria)
        Dim myComando As SqlCommand = New SqlCommand(mySelectQuery, BDados.Conexao)
        ' For an Int32, comparing with Nothing means comparing with 0, so a code of 0 means "no
        ' filter" and no parameter is added. For example, CdHorarioTrabalho = 5 and
        ' CdPessoaUsuaria = 0 binds only @CdHorarioTrabalho.
        If Not CdHorarioTrabalho = Nothing Then
            With myComando
                .Parameters.Add("@CdHorarioTrabalho", SqlDbType.Int)
                .Parameters("@CdHorarioTrabalho").Value = CdHorarioTrabalho
            End With
        End If
        ' Same zero-means-absent rule for the user code, so a real code of 0 can never be used as
        ' a filter value.
        If Not CdPessoaUsuaria = Nothing Then
            With myComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            Return myComando.ExecuteReader
        Catch myException As SqlException
            ' Wraps the database error in a message built by ParaString.MergeSqlEParametro from
            ' the command and the exception. The original is kept as the inner exception, so
            ' callers can catch one type for SQL failures.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(myComando, myException), myException)
        Catch myException As Exception
            Throw myException
        End Try
    End Function

    ''' <summary>
    ''' Same binding as _consultar, but with the SQL from _obterSQLSelect; the reader again belongs
    ''' to the caller. The ByRef arguments are only read, never written back.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdHorarioTrabalho As Int32, ByRef CdPessoaUsuaria As Int32) As System.Data.Common.DbDataReader Implements IHorarioTrabalhoDAL._obter
        Dim mySelectQuery As String = HorarioTrabalhoDALSQL._obterSQLSelect(CdHorarioTrabalho, CdPessoaUsuaria)
        Dim myComando As SqlCommand = New SqlCommand(mySelectQuery, BDados.Conexao)
        ' A zero code leaves its parameter unbound, so the SQL builder, which also receives the
        ' zero, must produce text without that placeholder.
        If Not CdHorarioTrabalho = Nothing Then
            With myComando
                .Parameters.Add("@CdHorarioTrabalho", SqlDbType.Int)
                .Parameters("@CdHorarioTrabalho").Value = CdHorarioTrabalho
            End With
        End If
        If Not CdPessoaUsuaria = Nothing Then
            With myComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            Return myComando.ExecuteReader
        Catch myException As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(myComando, myException), myException)
        Catch myException As Exception
            Throw myException
        End Try
    End Function

    ''' <summary>
    ''' Inserts one row from the business object. The command comes from _consultarComandoIncluir
    ''' with every parameter already declared, so only values are set here, and each name used must
    ''' exist in that factory or the indexer throws.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef HorarioTrabalhoBO As HorarioTrabalhoBO) Implements IHorarioTrabalhoDAL._incluir
        Dim myComando As System.Data.Common.DbCommand
        myComando = _consultarComandoIncluir(BDados.Conexao)
        With HorarioTrabalhoBO
            ' A zero code is written as DBNull rather than 0, so an object with no code assigned
            ' inserts NULL into that column.
            If Not .CdHorarioTrabalho = Nothing Then
                myComando.Parameters("@Cd_HorarioTrabalho").Value = .CdHorarioTrabalho
            Else
                myComando.Parameters("@Cd_HorarioTrabalho").Value = Convert.DBNull
            End If
            If Not .CdPessoaUsuaria = Nothing Then
                myComando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                myComando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' For a Date, Nothing is midnight on 1 January of year 1. That value maps to DBNull,
            ' which also keeps it out of the SqlDbType.DateTime range, whose earliest date falls
            ' in 1753.
            If Not .HrFinalAI = Nothing Then
                myComando.Parameters("@Hr_Final_AI").Value = .HrFinalAI
            Else
                myComando.Parameters("@Hr_Final_AI").Value = Convert.DBNull
            End If
            If Not .HrFinalDI = Nothing Then
                myComando.Parameters("@Hr_Final_DI").Value = .HrFinalDI
            Else
                myComando.Parameters("@Hr_Final_DI").Value = Convert.DBNull
            End If
            If Not .HrInicialAI = Nothing Then
                myComando.Parameters("@Hr_Inicial_AI").Value = .HrInicialAI
            Else
                myComando.Parameters("@Hr_Inicial_AI").Value = Convert.DBNull
            End If
            If Not .HrInicialDI = Nothing Then
                myComando.Parameters("@Hr_Inicial_DI").Value = .HrInicialDI
            Else
                myComando.Parameters("@Hr_Inicial_DI").Value = Convert.DBNull
            End If
            ' These five fields are tested with IsDBNull instead of against Nothing, so only
            ' DBNull.Value becomes NULL. A zero or False is written as it is.
            If Not IsDBNull(.IcSincronizado) Then
                myComando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                myComando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtDivisaoDaJornadaDiaria) Then
                myComando.Parameters("@Qt_DivisaoDaJornadaDiaria").Value = .QtDivisaoDaJornadaDiaria
            Else
                myComando.Parameters("@Qt_DivisaoDaJornadaDiaria").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtMinutosIntervaloDiluido) Then
                myComando.Parameters("@Qt_MinutosIntervaloDiluido").Value = .QtMinutosIntervaloDiluido
            Else
                myComando.Parameters("@Qt_MinutosIntervaloDiluido").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtMinutosPermanenciaEmpresa) Then
                myComando.Parameters("@Qt_MinutosPermanenciaEmpresa").Value = .QtMinutosPermanenciaEmpresa
            Else
                myComando.Parameters("@Qt_MinutosPermanenciaEmpresa").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtMinutosTrabalhado) Then
                myComando.Parameters("@Qt_MinutosTrabalhado").Value = .QtMinutosTrabalhado
            Else
                myComando.Parameters("@Qt_MinutosTrabalhado").Value = Convert.DBNull
            End If
        End With
        ' Runs without checking the affected row count; a constraint violation surfaces as a
        ' SqlException and is wrapped below.
        Try
            myComando.ExecuteNonQuery()
        Catch myException As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(myComando, myException), myException)
        Catch myException As Exception
            Throw myException
        End Try
    End Sub

    ''' <summary>
    ''' Updates a row with the same field-by-field value mapping as _incluir, so a change to the
    ''' mapping in one method needs the same change in the other. The key pair is bound like every
    ''' other field, and the UPDATE text decides how the row is located.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef HorarioTrabalhoBO As HorarioTrabalhoBO) Implements IHorarioTrabalhoDAL._alterar
        Dim myComando As System.Data.Common.DbCommand
        ' The command comes from _consultarComandoAtualizar, which declares the same eleven
        ' parameters as the insert factory.
        myComando = _consultarComandoAtualizar(BDados.Conexao)
        With HorarioTrabalhoBO
            If Not .CdHorarioTrabalho = Nothing Then
                myComando.Parameters("@Cd_HorarioTrabalho").Value = .CdHorarioTrabalho
            Else
                myComando.Parameters("@Cd_HorarioTrabalho").Value = Convert.DBNull
            End If
            If Not .CdPessoaUsuaria = Nothing Then
                myComando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                myComando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If Not .HrFinalAI = Nothing Then
                myComando.Parameters("@Hr_Final_AI").Value = .HrFinalAI
            Else
                myComando.Parameters("@Hr_Final_AI").Value = Convert.DBNull
            End If
            If Not .HrFinalDI = Nothing Then
                myComando.Parameters("@Hr_Final_DI").Value = .HrFinalDI
            Else
                myComando.Parameters("@Hr_Final_DI").Value = Convert.DBNull
            End If
            If Not .HrInicialAI = Nothing Then
                myComando.Parameters("@Hr_Inicial_AI").Value = .HrInicialAI
            Else
                myComando.Parameters("@Hr_Inicial_AI").Value = Convert.DBNull
            End If
            If Not .HrInicialDI = Nothing Then
                myComando.Parameters("@Hr_Inicial_DI").Value = .HrInicialDI
            Else
                myComando.Parameters("@Hr_Inicial_DI").Value = Convert.DBNull
            End If
            ' The flag and count fields again go through IsDBNull, so zero minutes are stored as
            ' 0, not NULL.
            If Not IsDBNull(.IcSincronizado) Then
                myComando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                myComando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtDivisaoDaJornadaDiaria) Then
                myComando.Parameters("@Qt_DivisaoDaJornadaDiaria").Value = .QtDivisaoDaJornadaDiaria
            Else
                myComando.Parameters("@Qt_DivisaoDaJornadaDiaria").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtMinutosIntervaloDiluido) Then
                myComando.Parameters("@Qt_MinutosIntervaloDiluido").Value = .QtMinutosIntervaloDiluido
            Else
                myComando.Parameters("@Qt_MinutosIntervaloDiluido").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtMinutosPermanenciaEmpresa) Then
                myComando.Parameters("@Qt_MinutosPermanenciaEmpresa").Value = .QtMinutosPermanenciaEmpresa
            Else
                myComando.Parameters("@Qt_MinutosPermanenciaEmpresa").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtMinutosTrabalhado) Then
                myComando.Parameters("@Qt_MinutosTrabalhado").Value = .QtMinutosTrabalhado
            Else
                myComando.Parameters("@Qt_MinutosTrabalhado").Value = Convert.DBNull
            End If
        End With
        Try
            myComando.ExecuteNonQuery()
        Catch myException As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(myComando, myException), myException)
        Catch myException As Exception
            Throw myException
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by key pair. Unlike the other writers, both codes are bound as given with no Nothing
    ''' test, so a zero is sent as 0 rather than DBNull.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdHorarioTrabalho As Int32, ByRef CdPessoaUsuaria As Int32) Implements IHorarioTrabalhoDAL._excluir
        Dim myComando As System.Data.Common.DbCommand
        ' The factory only declares the two parameters; their values are assigned on the next two
        ' lines.
        myComando = _consultarComandoExcluir(BDados.Conexao, CdHorarioTrabalho, CdPessoaUsuaria)
        myComando.Parameters("@Cd_HorarioTrabalho").Value = CdHorarioTrabalho
        myComando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        Try
            myComando.ExecuteNonQuery()
        Catch myException As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(myComando, myException), myException)
        Catch myException As Exception
            Throw myException
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the existence query yields a value for the given codes, using the same
    ''' zero-means-no-filter binding as _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdHorarioTrabalho As Int32, ByRef CdPessoaUsuaria As Int32) As Boolean Implements IHorarioTrabalhoDAL._existe
        Dim mySelectQuery As String = HorarioTrabalhoDALSQL._existeSQLSelect(CdHorarioTrabalho, CdPessoaUsuaria)
        Dim myComando As New SqlCommand(mySelectQuery, BDados.Conexao)
        Dim myResultado As String
        If Not CdHorarioTrabalho = Nothing Then
            With myComando
                .Parameters.Add("@CdHorarioTrabalho", SqlDbType.Int)
                .Parameters("@CdHorarioTrabalho").Value = CdHorarioTrabalho
            End With
        End If
        If Not CdPessoaUsuaria = Nothing Then
            With myComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            ' ExecuteScalar returns Nothing when the query produces no row, and assigning that to
            ' the String leaves myResultado as Nothing.
            myResultado = myComando.ExecuteScalar
            ' In Visual Basic a Nothing string compares equal to String.Empty, so "no row" and an
            ' empty string both give False. Any other text, such as "1", gives True.
            If Not myResultado = String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(myComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the scalar from the identifier query converted to Integer. No parameters are bound,
    ''' so the SQL text must need none.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IHorarioTrabalhoDAL._consultarIdentificador
        Dim mySelectQuery As String = HorarioTrabalhoDALSQL._consultarSQLSelectIdentificador()
        Dim myComando As New SqlCommand(mySelectQuery, BDados.Conexao)

        Try
            ' A Nothing result (no row) converts to 0 under the implicit Integer conversion.
            Return myComando.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(myComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored checksum for one record by key pair, with the same zero-means-absent
    ''' parameter binding, or 0 when the query yields NULL.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdHorarioTrabalho As Int32, ByRef CdPessoaUsuaria As Int32) As Integer Implements IHorarioTrabalhoDAL._obterNoCheckSum
        Dim mySelectQuery As String = HorarioTrabalhoDALSQL._obterNoCheckSumSQLSelect(CdHorarioTrabalho, CdPessoaUsuaria)
        Dim myComando As SqlCommand = New SqlCommand(mySelectQuery, BDados.Conexao)
        If Not CdHorarioTrabalho = Nothing Then
            With myComando
                .Parameters.Add("@CdHorarioTrabalho", SqlDbType.Int)
                .Parameters("@CdHorarioTrabalho").Value = CdHorarioTrabalho
            End With
        End If
        If Not CdPessoaUsuaria = Nothing Then
            With myComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            ' DBNull becomes 0. When no row is found, ExecuteScalar returns Nothing, IsDBNull is
            ' False, and the Nothing returned on the next line converts to Integer 0, so both
            ' cases give 0.
            If IsDBNull(myComando.ExecuteScalar) Then
                Return 0
            End If
            ' The returned value comes from a second execution of the same command, not from the
            ' result tested above.
            Return myComando.ExecuteScalar
        Catch myException As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(myComando, myException), myException)
        Catch myException As Exception
            Throw myException
        End Try
    End Function

    ''' <summary>
    ''' Runs the per-record checksum update for the row named by the object's key pair. Only the two
    ''' codes are bound; any other value the SQL needs must come from the row itself.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef HorarioTrabalhoBO As HorarioTrabalhoBO) Implements IHorarioTrabalhoDAL._atualizarCheckSumDeRegistroPAF
        Dim myComando As System.Data.Common.DbCommand
        myComando = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With HorarioTrabalhoBO
            ' A zero code becomes DBNull here, as in the insert and update methods.
            If Not .CdHorarioTrabalho = Nothing Then
                myComando.Parameters("@Cd_HorarioTrabalho").Value = .CdHorarioTrabalho
            Else
                myComando.Parameters("@Cd_HorarioTrabalho").Value = Convert.DBNull
            End If
            If Not .CdPessoaUsuaria = Nothing Then
                myComando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                myComando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

        End With
        Try
            myComando.ExecuteNonQuery()
        Catch myException As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(myComando, myException), myException)
        Catch myException As Exception
            Throw myException
        End Try
    End Sub

    ''' <summary>
    ''' Runs the parameterless table-level checksum command built by
    ''' _obterComandoAtualizarCheckSumDeTabelaPAF.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IHorarioTrabalhoDAL._atualizarCheckSumDeTabelaPAF
        Dim myComando As System.Data.Common.DbCommand
        myComando = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            myComando.ExecuteNonQuery()
        Catch myException As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(myComando, myException), myException)
        Catch myException As Exception
            Throw myException
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the table validation query's scalar equals 0.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IHorarioTrabalhoDAL._validarCheckSumDeTabelaPAF
        Dim mySelectQuery As String = HorarioTrabalhoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim myComando As SqlCommand = New SqlCommand(mySelectQuery, BDados.Conexao)
        Dim myBoolean As Boolean = False
        Try
            ' The scalar is compared late-bound with 0. A result of 0 returns True; a result of 3,
            ' for example, leaves myBoolean False.
            If myComando.ExecuteScalar = 0 Then
                myBoolean = True
            End If
            Return myBoolean
        Catch myException As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(myComando, myException), myException)
        Catch myException As Exception
            Throw myException
        End Try
    End Function

    ''' <summary>
    ''' Per-record validation: binds the object's key pair, with zero codes sent as DBNull, and
    ''' returns True only when the scalar is 0.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef HorarioTrabalhoBO As HorarioTrabalhoBO) As Boolean Implements IHorarioTrabalhoDAL._validarCheckSumDeRegistroPAF
        Dim mySelectQuery As String = HorarioTrabalhoDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim myComando As SqlCommand = New SqlCommand(mySelectQuery, BDados.Conexao)
        ' These parameters are declared inline rather than through a factory. The source-column
        ' argument only matters when a command runs through a data adapter.
        myComando.Parameters.Add("@Cd_HorarioTrabalho", SqlDbType.Int, 10, "Cd_HorarioTrabalho")
        myComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        With HorarioTrabalhoBO
            If Not .CdHorarioTrabalho = Nothing Then
                myComando.Parameters("@Cd_HorarioTrabalho").Value = .CdHorarioTrabalho
            Else
                myComando.Parameters("@Cd_HorarioTrabalho").Value = Convert.DBNull
            End If
            If Not .CdPessoaUsuaria = Nothing Then
                myComando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                myComando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
        End With
        Dim myBoolean As Boolean
        Try
            ' myBoolean starts as False by default, so any non-zero scalar gives False.
            If myComando.ExecuteScalar = 0 Then
                myBoolean = True
            End If
            Return myBoolean
        Catch myException As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(myComando, myException), myException)
        Catch myException As Exception
            Throw myException
        End Try
    End Function

    ''' <summary>
    ''' Builds the insert command with every column parameter declared but no values, which _incluir
    ''' fills in. The names here, the insert SQL and the assignments in _incluir must all agree.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim myInsertQuery As String = HorarioTrabalhoDALSQL._consultarSQLInsert()
        Dim myComando As New SqlCommand(myInsertQuery, conexao)

        ' The fourth argument is the source column name, used only by data adapters; here values
        ' are set directly instead.
        myComando.Parameters.Add("@Cd_HorarioTrabalho", SqlDbType.Int, 10, "Cd_HorarioTrabalho")
        myComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ' The time columns use SqlDbType.DateTime, which is why default Date values are replaced
        ' by DBNull before execution.
        myComando.Parameters.Add("@Hr_Final_AI", SqlDbType.DateTime, 10, "Hr_Final_AI")
        myComando.Parameters.Add("@Hr_Final_DI", SqlDbType.DateTime, 10, "Hr_Final_DI")
        myComando.Parameters.Add("@Hr_Inicial_AI", SqlDbType.DateTime, 10, "Hr_Inicial_AI")
        myComando.Parameters.Add("@Hr_Inicial_DI", SqlDbType.DateTime, 10, "Hr_Inicial_DI")
        myComando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        myComando.Parameters.Add("@Qt_DivisaoDaJornadaDiaria", SqlDbType.Int, 10, "Qt_DivisaoDaJornadaDiaria")
        myComando.Parameters.Add("@Qt_MinutosIntervaloDiluido", SqlDbType.Int, 10, "Qt_MinutosIntervaloDiluido")
        myComando.Parameters.Add("@Qt_MinutosPermanenciaEmpresa", SqlDbType.Int, 10, "Qt_MinutosPermanenciaEmpresa")
        myComando.Parameters.Add("@Qt_MinutosTrabalhado", SqlDbType.Int, 10, "Qt_MinutosTrabalhado")
        Return myComando
    End Function

    ''' <summary>
    ''' Same parameter list as the insert command, for the UPDATE text; _alterar depends on every
    ''' name existing here.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim myUpdateQuery As String = HorarioTrabalhoDALSQL._consultarSQLUpdate()
        Dim myComando As New SqlCommand(myUpdateQuery, conexao)

        myComando.Parameters.Add("@Cd_HorarioTrabalho", SqlDbType.Int, 10, "Cd_HorarioTrabalho")
        myComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        myComando.Parameters.Add("@Hr_Final_AI", SqlDbType.DateTime, 10, "Hr_Final_AI")
        myComando.Parameters.Add("@Hr_Final_DI", SqlDbType.DateTime, 10, "Hr_Final_DI")
        myComando.Parameters.Add("@Hr_Inicial_AI", SqlDbType.DateTime, 10, "Hr_Inicial_AI")
        myComando.Parameters.Add("@Hr_Inicial_DI", SqlDbType.DateTime, 10, "Hr_Inicial_DI")
        myComando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        myComando.Parameters.Add("@Qt_DivisaoDaJornadaDiaria", SqlDbType.Int, 10, "Qt_DivisaoDaJornadaDiaria")
        myComando.Parameters.Add("@Qt_MinutosIntervaloDiluido", SqlDbType.Int, 10, "Qt_MinutosIntervaloDiluido")
        myComando.Parameters.Add("@Qt_MinutosPermanenciaEmpresa", SqlDbType.Int, 10, "Qt_MinutosPermanenciaEmpresa")
        myComando.Parameters.Add("@Qt_MinutosTrabalhado", SqlDbType.Int, 10, "Qt_MinutosTrabalhado")
        Return myComando
    End Function

    ''' <summary>
    ''' Only the two key parameters are declared here; _excluir sets their values after this
    ''' returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdHorarioTrabalho As Int32, ByRef CdPessoaUsuaria As Int32) As System.Data.Common.DbCommand
        Dim myDeleteQuery As String = HorarioTrabalhoDALSQL._consultarSQLDelete()
        Dim myComando As New SqlCommand(myDeleteQuery, conexao)

        myComando.Parameters.Add("@Cd_HorarioTrabalho", SqlDbType.Int, 10, "Cd_HorarioTrabalho")
        myComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Return myComando
    End Function

    ''' <summary>
    ''' Declares only the key pair for the per-record checksum update used by
    ''' _atualizarCheckSumDeRegistroPAF.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim myUpdateQuery As String = HorarioTrabalhoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim myComando As New SqlCommand(myUpdateQuery, conexao)

        myComando.Parameters.Add("@Cd_HorarioTrabalho", SqlDbType.Int, 10, "Cd_HorarioTrabalho")
        myComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Return myComando
    End Function

    ''' <summary>
    ''' Wraps the table checksum SQL in a command with no parameters, so
    ''' _atualizarCheckSumDeTabelaPAF can execute it directly.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim myUpdateQuery As String = HorarioTrabalhoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim myComando As New SqlCommand(myUpdateQuery, conexao)

        Return myComando
    End Function
End Class
