' Reads and writes daily closing rows in SQL Server through ADO.NET, implementing IFecDiarioDAL.
' Every method takes the open connection from BDados.Conexao and gets its SQL text from
' FecDiarioDALSQL. It then binds parameters on a SqlCommand and runs it with ExecuteReader,
' ExecuteNonQuery or ExecuteScalar. Query methods add a parameter only when its argument differs
' from its type's default, so 0 and the default Date mean "not given". Insert and update instead
' write DBNull for those defaults. Any SqlException is rethrown as ExecuteSqlException, built from
' the failed command and the original exception.
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' The interface members are Private and bound with Implements, so outside code reaches them only
''' through an IFecDiarioDAL reference. All arguments are declared ByRef, but none is reassigned
''' here, so callers' variables are left unchanged.
''' </summary>
Public Class FecDiarioDALSqlServer
    Implements IFecDiarioDAL

    ''' <summary>
    ''' Returns an open reader over the rows matched by the optional user code and closing date,
    ''' leaving the reader for the caller to consume and close.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal DtFecDiario As DateTime = Nothing) As System.Data.Common.DbDataReader Implements IFecDiarioDAL._consultar

        ' The SQL text is built from the same two arguments that decide, below, which parameters
        ' get attached. The "@CdPessoaUsuaria" and "@DtFecDiario" names (no underscore) must match
        ' what this builder emits.
        Dim consulta As String = FecDiarioDALSQL._consultarSQLSelect(CdPessoaUsuaria, DtFecDiario)
        Dim cmd As SqlCommand = New SqlCommand(consulta, BDados.Conexao)

        ' For an Integer, comparing with Nothing means comparing with 0. A user code of 0
        ' therefore adds no parameter, e.g. CdPessoaUsuaria = 0 leaves only the date parameter, if
        ' any.
        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' For a Date, Nothing is DateTime.MinValue (#1/1/0001#). Only a date other than that
        ' default binds @DtFecDiario.
        If DtFecDiario <> Nothing Then
            With cmd
                .Parameters.Add("@DtFecDiario", SqlDbType.DateTime)
                .Parameters("@DtFecDiario").Value = DtFecDiario
            End With
        End If

        Try
            ' The reader keeps the connection busy while open. Without multiple active result sets
            ' enabled, the caller must close it before running another command on BDados.Conexao.
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            ' The new exception's message comes from ParaString.MergeSqlEParametro using both the
            ' command and the SqlException, and the SqlException is kept as the inner exception.
            ' Non-SQL exceptions go to the next Catch and are rethrown.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch oex As Exception
            Throw oex
        End Try

    End Function

    ''' <summary>
    ''' Same parameter rules and reader contract as _consultar, but the SQL comes from
    ''' _obterSQLSelect and both key arguments are required by the signature. A 0 user code or
    ''' default date still adds no parameter.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, _
                            ByRef CdPessoaUsuaria As Integer, ByRef DtFecDiario As Date) As System.Data.Common.DbDataReader Implements IFecDiarioDAL._obter

        Dim consulta As String = FecDiarioDALSQL._obterSQLSelect(CdPessoaUsuaria, DtFecDiario)
        Dim cmd As SqlCommand = New SqlCommand(consulta, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DtFecDiario <> Nothing Then
            With cmd
                .Parameters.Add("@DtFecDiario", SqlDbType.DateTime)
                .Parameters("@DtFecDiario").Value = DtFecDiario
            End With
        End If


        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch oex As Exception
            Throw oex
        End Try

    End Function

    ''' <summary>
    ''' Inserts one row from FecDiarioBO, copying each of its properties into the matching parameter
    ''' declared by _consultarComandoIncluir.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, _
                         ByRef FecDiarioBO As FecDiarioBO) Implements IFecDiarioDAL._incluir

        ' A fresh command is created per call with all 19 parameters already declared, so each If
        ' below only sets a Value. Renaming a parameter here without changing the helper raises an
        ' error on lookup by name.
        Dim cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)
        Dim o As FecDiarioBO = FecDiarioBO
        ' Key fields use the default-value test: a user code of 0 is stored as NULL, e.g.
        ' o.CdPessoaUsuaria = 0 writes DBNull to @Cd_PessoaUsuaria.
        If o.CdPessoaUsuaria <> Nothing Then
            cmd.Parameters("@Cd_PessoaUsuaria").Value = o.CdPessoaUsuaria
        Else
            cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
        End If
        ' The remaining fields are tested only for DBNull. A property that already holds
        ' DBNull.Value is written as DBNull. Any other value, including 0 or False, is sent
        ' unchanged.
        If Not IsDBNull(o.DsResultado) Then
            cmd.Parameters("@Ds_Resultado").Value = o.DsResultado
        Else
            cmd.Parameters("@Ds_Resultado").Value = Convert.DBNull
        End If
        ' A closing date equal to Date's default (#1/1/0001#) is stored as NULL rather than sent
        ' as a date.
        If o.DtFecDiario <> Nothing Then
            cmd.Parameters("@Dt_FecDiario").Value = o.DtFecDiario
        Else
            cmd.Parameters("@Dt_FecDiario").Value = Convert.DBNull
        End If
        If Not IsDBNull(o.IcSincronizado) Then
            cmd.Parameters("@Ic_Sincronizado").Value = o.IcSincronizado
        Else
            cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
        End If
        If Not IsDBNull(o.VlAcrFat) Then
            cmd.Parameters("@Vl_AcrFat").Value = o.VlAcrFat
        Else
            cmd.Parameters("@Vl_AcrFat").Value = Convert.DBNull
        End If
        If Not IsDBNull(o.VlCobDig) Then
            cmd.Parameters("@Vl_CobDig").Value = o.VlCobDig
        Else
            cmd.Parameters("@Vl_CobDig").Value = Convert.DBNull
        End If
        If Not IsDBNull(o.VlCobFat) Then
            cmd.Parameters("@Vl_CobFat").Value = o.VlCobFat
        Else
            cmd.Parameters("@Vl_CobFat").Value = Convert.DBNull
        End If
        If Not IsDBNull(o.VlCupomDig) Then
            cmd.Parameters("@Vl_CupomDig").Value = o.VlCupomDig
        Else
            cmd.Parameters("@Vl_CupomDig").Value = Convert.DBNull
        End If
        If Not IsDBNull(o.VlCupomFat) Then
            cmd.Parameters("@Vl_CupomFat").Value = o.VlCupomFat
        Else
            cmd.Parameters("@Vl_CupomFat").Value = Convert.DBNull
        End If
        If Not IsDBNull(o.VlDesFat) Then
            cmd.Parameters("@Vl_DesFat").Value = o.VlDesFat
        Else
            cmd.Parameters("@Vl_DesFat").Value = Convert.DBNull
        End If
        If Not IsDBNull(o.VlInsRecDia) Then
            cmd.Parameters("@Vl_InsRecDia").Value = o.VlInsRecDia
        Else
            cmd.Parameters("@Vl_InsRecDia").Value = Convert.DBNull
        End If
        If Not IsDBNull(o.VlJurosRec) Then
            cmd.Parameters("@Vl_JurosRec").Value = o.VlJurosRec
        Else
            cmd.Parameters("@Vl_JurosRec").Value = Convert.DBNull
        End If
        If Not IsDBNull(o.VlNovInsDia) Then
            cmd.Parameters("@Vl_NovInsDia").Value = o.VlNovInsDia
        Else
            cmd.Parameters("@Vl_NovInsDia").Value = Convert.DBNull
        End If
        If Not IsDBNull(o.VlPagCob) Then
            cmd.Parameters("@Vl_PagCob").Value = o.VlPagCob
        Else
            cmd.Parameters("@Vl_PagCob").Value = Convert.DBNull
        End If
        If Not IsDBNull(o.VlProvInsDia) Then
            cmd.Parameters("@Vl_ProvInsDia").Value = o.VlProvInsDia
        Else
            cmd.Parameters("@Vl_ProvInsDia").Value = Convert.DBNull
        End If
        If Not IsDBNull(o.VlSalAntCob) Then
            cmd.Parameters("@Vl_SalAntCob").Value = o.VlSalAntCob
        Else
            cmd.Parameters("@Vl_SalAntCob").Value = Convert.DBNull
        End If
        If Not IsDBNull(o.VlSalAntCupom) Then
            cmd.Parameters("@Vl_SalAntCupom").Value = o.VlSalAntCupom
        Else
            cmd.Parameters("@Vl_SalAntCupom").Value = Convert.DBNull
        End If
        If Not IsDBNull(o.VlSalAntProIns) Then
            cmd.Parameters("@Vl_SalAntProIns").Value = o.VlSalAntProIns
        Else
            cmd.Parameters("@Vl_SalAntProIns").Value = Convert.DBNull
        End If
        If Not IsDBNull(o.VlSalAtuProIns) Then
            cmd.Parameters("@Vl_SalAtuProIns").Value = o.VlSalAtuProIns
        Else
            cmd.Parameters("@Vl_SalAtuProIns").Value = Convert.DBNull
        End If

        Try
            ' The affected-row count returned by ExecuteNonQuery is discarded, so an insert the
            ' database skips without error is not reported here.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch oex As Exception
            Throw oex
        End Try
    End Sub

    ''' <summary>
    ''' Updates from FecDiarioBO with the same property-to-parameter mapping and NULL rules as
    ''' _incluir, using the command from _consultarComandoAtualizar. Adding a field means changing
    ''' both methods and both command helpers together.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, _
                         ByRef FecDiarioBO As FecDiarioBO) Implements IFecDiarioDAL._alterar

        Dim cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        Dim o As FecDiarioBO = FecDiarioBO
        If o.CdPessoaUsuaria <> Nothing Then
            cmd.Parameters("@Cd_PessoaUsuaria").Value = o.CdPessoaUsuaria
        Else
            cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
        End If
        If Not IsDBNull(o.DsResultado) Then
            cmd.Parameters("@Ds_Resultado").Value = o.DsResultado
        Else
            cmd.Parameters("@Ds_Resultado").Value = Convert.DBNull
        End If
        If o.DtFecDiario <> Nothing Then
            cmd.Parameters("@Dt_FecDiario").Value = o.DtFecDiario
        Else
            cmd.Parameters("@Dt_FecDiario").Value = Convert.DBNull
        End If
        If Not IsDBNull(o.IcSincronizado) Then
            cmd.Parameters("@Ic_Sincronizado").Value = o.IcSincronizado
        Else
            cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
        End If
        If Not IsDBNull(o.VlAcrFat) Then
            cmd.Parameters("@Vl_AcrFat").Value = o.VlAcrFat
        Else
            cmd.Parameters("@Vl_AcrFat").Value = Convert.DBNull
        End If
        If Not IsDBNull(o.VlCobDig) Then
            cmd.Parameters("@Vl_CobDig").Value = o.VlCobDig
        Else
            cmd.Parameters("@Vl_CobDig").Value = Convert.DBNull
        End If
        If Not IsDBNull(o.VlCobFat) Then
            cmd.Parameters("@Vl_CobFat").Value = o.VlCobFat
        Else
            cmd.Parameters("@Vl_CobFat").Value = Convert.DBNull
        End If
        If Not IsDBNull(o.VlCupomDig) Then
            cmd.Parameters("@Vl_CupomDig").Value = o.VlCupomDig
        Else
            cmd.Parameters("@Vl_CupomDig").Value = Convert.DBNull
        End If
        If Not IsDBNull(o.VlCupomFat) Then
            cmd.Parameters("@Vl_CupomFat").Value = o.VlCupomFat
        Else
            cmd.Parameters("@Vl_CupomFat").Value = Convert.DBNull
        End If
        If Not IsDBNull(o.VlDesFat) Then
            cmd.Parameters("@Vl_DesFat").Value = o.VlDesFat
        Else
            cmd.Parameters("@Vl_DesFat").Value = Convert.DBNull
        End If
        If Not IsDBNull(o.VlInsRecDia) Then
            cmd.Parameters("@Vl_InsRecDia").Value = o.VlInsRecDia
        Else
            cmd.Parameters("@Vl_InsRecDia").Value = Convert.DBNull
        End If
        If Not IsDBNull(o.VlJurosRec) Then
            cmd.Parameters("@Vl_JurosRec").Value = o.VlJurosRec
        Else
            cmd.Parameters("@Vl_JurosRec").Value = Convert.DBNull
        End If
        If Not IsDBNull(o.VlNovInsDia) Then
            cmd.Parameters("@Vl_NovInsDia").Value = o.VlNovInsDia
        Else
            cmd.Parameters("@Vl_NovInsDia").Value = Convert.DBNull
        End If
        If Not IsDBNull(o.VlPagCob) Then
            cmd.Parameters("@Vl_PagCob").Value = o.VlPagCob
        Else
            cmd.Parameters("@Vl_PagCob").Value = Convert.DBNull
        End If
        If Not IsDBNull(o.VlProvInsDia) Then
            cmd.Parameters("@Vl_ProvInsDia").Value = o.VlProvInsDia
        Else
            cmd.Parameters("@Vl_ProvInsDia").Value = Convert.DBNull
        End If
        If Not IsDBNull(o.VlSalAntCob) Then
            cmd.Parameters("@Vl_SalAntCob").Value = o.VlSalAntCob
        Else
            cmd.Parameters("@Vl_SalAntCob").Value = Convert.DBNull
        End If
        If Not IsDBNull(o.VlSalAntCupom) Then
            cmd.Parameters("@Vl_SalAntCupom").Value = o.VlSalAntCupom
        Else
            cmd.Parameters("@Vl_SalAntCupom").Value = Convert.DBNull
        End If
        If Not IsDBNull(o.VlSalAntProIns) Then
            cmd.Parameters("@Vl_SalAntProIns").Value = o.VlSalAntProIns
        Else
            cmd.Parameters("@Vl_SalAntProIns").Value = Convert.DBNull
        End If
        If Not IsDBNull(o.VlSalAtuProIns) Then
            cmd.Parameters("@Vl_SalAtuProIns").Value = o.VlSalAtuProIns
        Else
            cmd.Parameters("@Vl_SalAtuProIns").Value = Convert.DBNull
        End If

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch oex As Exception
            Throw oex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by user code and closing date; the helper only declares the two parameters and their
    ''' values are assigned here.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtFecDiario As Date) Implements IFecDiarioDAL._excluir

        Dim cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, DtFecDiario)

        ' Unlike the query methods, there is no default-value check: 0 and Date's default are sent
        ' as values, not omitted or turned into NULL.
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        cmd.Parameters("@Dt_FecDiario").Value = DtFecDiario

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch oex As Exception
            Throw oex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the query from _existeSQLSelect yields a non-empty first value, using the
    ''' same optional-parameter rules as _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, _
                             ByRef CdPessoaUsuaria As Integer, ByRef DtFecDiario As Date) As Boolean Implements IFecDiarioDAL._existe

        Dim consulta As String = FecDiarioDALSQL._existeSQLSelect(CdPessoaUsuaria, DtFecDiario)
        Dim cmd As SqlCommand = New SqlCommand(consulta, BDados.Conexao)

        Dim result As String

        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DtFecDiario <> Nothing Then
            With cmd
                .Parameters.Add("@DtFecDiario", SqlDbType.DateTime)
                .Parameters("@DtFecDiario").Value = DtFecDiario
            End With
        End If

        Try
            ' ExecuteScalar gives the first column of the first row, or Nothing when there are no
            ' rows. The value is converted to String by this assignment, and a DBNull value raises
            ' InvalidCastException, which the general Catch rethrows.
            result = cmd.ExecuteScalar()
            ' VB string comparison treats Nothing as equal to String.Empty. So no rows gives
            ' False, and so does a row whose first value converts to "". Any other text, e.g. "1",
            ' gives True.
            If result <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch oex As Exception
            Throw oex
        End Try

    End Function

    ''' <summary>
    ''' Runs the fixed query from _consultarSQLSelectIdentificador and returns its scalar as an
    ''' Integer through implicit conversion.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IFecDiarioDAL._consultarIdentificador

        Dim consulta As String = FecDiarioDALSQL._consultarSQLSelectIdentificador()
        Dim cmd As SqlCommand = New SqlCommand(consulta, BDados.Conexao)

        Try
            ' Nothing (no rows) converts to 0. A DBNull scalar cannot convert to Integer and
            ' raises InvalidCastException, rethrown by the general Catch.
            Return cmd.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch oex As Exception
            Throw oex
        End Try
    End Function

    ''' <summary>
    ''' Returns the integer scalar from _obterNoCheckSumSQLSelect for the given key, with the same
    ''' optional-parameter rules as _consultar.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtFecDiario As Date) As Integer Implements IFecDiarioDAL._obterNoCheckSum

        Dim consulta As String = FecDiarioDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, DtFecDiario)
        Dim cmd As SqlCommand = New SqlCommand(consulta, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DtFecDiario <> Nothing Then
            With cmd
                .Parameters.Add("@DtFecDiario", SqlDbType.DateTime)
                .Parameters("@DtFecDiario").Value = DtFecDiario
            End With
        End If


        Try
            ' The scalar is fetched once for the DBNull test and again for the returned value.
            ' Returning Nothing from an Integer function yields 0, so a NULL result comes back as
            ' 0.
            If IsDBNull(cmd.ExecuteScalar) Then
                Return Nothing
            Else
                Return cmd.ExecuteScalar
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch oex As Exception
            Throw oex
        End Try

    End Function
    ''' <summary>
    ''' Runs the stock and kardex update statement for a user from a start date, optionally limited
    ''' to one product and optionally with the kardex flag set.
    ''' </summary>
    Private Sub _atualizaEstoqueKardex(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtInicialDeAtualizacao As DateTime, ByRef CdProduto As Integer, ByRef IcAtualizarKardex As Boolean) Implements IFecDiarioDAL._atualizaEstoqueKardex
        ' The SQL text takes no arguments, so it is the same whichever parameters are attached.
        ' Parameter names here use the underscore form (@Cd_PessoaUsuaria), unlike the query
        ' methods above.
        Dim consulta As String = FecDiarioDALSQL.SelectEstoqueKardexSQL()
        Dim cmd As SqlCommand = New SqlCommand(consulta, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
                .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DtInicialDeAtualizacao <> Nothing Then
            With cmd
                .Parameters.Add("@Dt_InicialDeAtualizacao", SqlDbType.DateTime)
                .Parameters("@Dt_InicialDeAtualizacao").Value = DtInicialDeAtualizacao
            End With
        End If

        ' Product is handled differently from user and date: a code of 0 still binds @Cd_Produto,
        ' but as NULL. So CdProduto = 0 sends NULL rather than leaving the parameter out.
        If CdProduto <> Nothing Then
            With cmd
                .Parameters.Add("@Cd_Produto", SqlDbType.Int)
                .Parameters("@Cd_Produto").Value = CdProduto
            End With
        Else
            cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int).Value = Convert.DBNull
        End If

        ' Only True binds @Ic_AtualizarKardex; False leaves the parameter off the command entirely
        ' instead of sending 0.
        If IcAtualizarKardex Then
            With cmd
                .Parameters.Add("@Ic_AtualizarKardex", SqlDbType.Bit)
                .Parameters("@Ic_AtualizarKardex").Value = IcAtualizarKardex
            End With
        End If

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch oex As Exception
            Throw oex
        End Try


    End Sub
    ''' <summary>
    ''' Runs the stock calculation check for a user and optional product starting at
    ''' DtInicialDeAtualizacao, and returns True once the statement finishes.
    ''' </summary>
    Private Function _conferirCalculoEstoque(ByRef BDados As BancoDeDados, ByRef DtInicialDeAtualizacao As DateTime, ByRef CdProduto As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IFecDiarioDAL._conferirCalculoEstoque

        ' The start date shapes the SQL text itself and is not bound as a parameter; only user
        ' code and product code are bound, each only when non-zero.
        Dim consulta As String = FecDiarioDALSQL.SelectConferirCalculoEstoqueSQL(DtInicialDeAtualizacao)
        Dim cmd As SqlCommand = New SqlCommand(consulta, BDados.Conexao)
        Dim res As Boolean = False

        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
                .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProduto <> Nothing Then
            With cmd
                .Parameters.Add("@Cd_Produto", SqlDbType.Int)
                .Parameters("@Cd_Produto").Value = CdProduto
            End With
        End If

        Try
            ' The method has no path that returns False: a completed statement returns True, and
            ' any failure leaves through the Catch blocks as an exception.
            cmd.ExecuteNonQuery()
            res = True
            Return res
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch oex As Exception
            Throw oex
        End Try


    End Function


#Region "CheckSUM"

    ''' <summary>
    ''' Executes the statement from _selectUpDateCheckSumDeRegistroPAFSQL with no parameters bound,
    ''' through the command built by _obterComandoCheckSumDeRegistroPAF.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef FecDiario As FecDiarioBO) Implements IFecDiarioDAL._atualizarCheckSumDeRegistroPAF

        Dim cmd As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        Try

            cmd.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch oex As Exception
            Throw oex
        End Try

    End Sub
    ''' <summary>
    ''' Executes the statement from _selectUpDateCheckSumDeTabelaPAFSQL, also without parameters,
    ''' through _obterComandoAtualizarCheckSumDeTabelaPAF.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IFecDiarioDAL._atualizarCheckSumDeTabelaPAF

        Dim cmd As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try

            cmd.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch oex As Exception
            Throw oex
        End Try

    End Sub

    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IFecDiarioDAL._validarCheckSumDeTabelaPAF

        Dim consulta As String = FecDiarioDALSQL._selectValidarCheckSumDeTabelaPAFSQL
        Dim cmd As SqlCommand = New SqlCommand(consulta, BDados.Conexao)

        Dim result As Boolean = False

        Try

            Return result

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch oex As Exception
            Throw oex
        End Try

    End Function
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef FecDiario As FecDiarioBO) As Boolean Implements IFecDiarioDAL._validarCheckSumDeRegistroPAF

        Dim consulta As String = FecDiarioDALSQL._selectValidarCheckSumDeRegistroPAFSQL
        Dim cmd As SqlCommand = New SqlCommand(consulta, BDados.Conexao)

        Dim result As Boolean

        Try

            Return result

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch oex As Exception
            Throw oex
        End Try

    End Function


#End Region

#Region "Comandos"

    ''' <summary>
    ''' Builds the insert command with every column parameter declared but no values set; _incluir
    ''' fills each Value before running it.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim consulta As String = FecDiarioDALSQL._consultarSQLInsert()
        Dim cmd As SqlCommand = New SqlCommand(consulta, conexao)
        With cmd
            ' The size argument has no effect for fixed-size types such as Int, DateTime and Bit.
            ' The fourth argument names the source column used by DataAdapter mapping, while this
            ' class assigns Value directly.
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ds_Resultado", SqlDbType.VarChar, 2147483647, "Ds_Resultado")
            .Parameters.Add("@Dt_FecDiario", SqlDbType.DateTime, 10, "Dt_FecDiario")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Vl_AcrFat", SqlDbType.Decimal, 15, "Vl_AcrFat")
            .Parameters.Add("@Vl_CobDig", SqlDbType.Decimal, 15, "Vl_CobDig")
            .Parameters.Add("@Vl_CobFat", SqlDbType.Decimal, 15, "Vl_CobFat")
            .Parameters.Add("@Vl_CupomDig", SqlDbType.Decimal, 15, "Vl_CupomDig")
            .Parameters.Add("@Vl_CupomFat", SqlDbType.Decimal, 15, "Vl_CupomFat")
            .Parameters.Add("@Vl_DesFat", SqlDbType.Decimal, 15, "Vl_DesFat")
            .Parameters.Add("@Vl_InsRecDia", SqlDbType.Decimal, 15, "Vl_InsRecDia")
            .Parameters.Add("@Vl_JurosRec", SqlDbType.Decimal, 15, "Vl_JurosRec")
            .Parameters.Add("@Vl_NovInsDia", SqlDbType.Decimal, 15, "Vl_NovInsDia")
            .Parameters.Add("@Vl_PagCob", SqlDbType.Decimal, 15, "Vl_PagCob")
            .Parameters.Add("@Vl_ProvInsDia", SqlDbType.Decimal, 15, "Vl_ProvInsDia")
            .Parameters.Add("@Vl_SalAntCob", SqlDbType.Decimal, 15, "Vl_SalAntCob")
            .Parameters.Add("@Vl_SalAntCupom", SqlDbType.Decimal, 15, "Vl_SalAntCupom")
            .Parameters.Add("@Vl_SalAntProIns", SqlDbType.Decimal, 15, "Vl_SalAntProIns")
            .Parameters.Add("@Vl_SalAtuProIns", SqlDbType.Decimal, 15, "Vl_SalAtuProIns")
        End With
        Return cmd
    End Function
    ''' <summary>
    ''' Declares the same 19 parameters as the insert helper for the update SQL. _alterar looks up
    ''' each name, so the two lists must stay identical to what _consultarSQLUpdate expects.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim consulta As String = FecDiarioDALSQL._consultarSQLUpdate()
        Dim cmd As SqlCommand = New SqlCommand(consulta, conexao)
        With cmd
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ds_Resultado", SqlDbType.VarChar, 2147483647, "Ds_Resultado")
            .Parameters.Add("@Dt_FecDiario", SqlDbType.DateTime, 10, "Dt_FecDiario")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Vl_AcrFat", SqlDbType.Decimal, 15, "Vl_AcrFat")
            .Parameters.Add("@Vl_CobDig", SqlDbType.Decimal, 15, "Vl_CobDig")
            .Parameters.Add("@Vl_CobFat", SqlDbType.Decimal, 15, "Vl_CobFat")
            .Parameters.Add("@Vl_CupomDig", SqlDbType.Decimal, 15, "Vl_CupomDig")
            .Parameters.Add("@Vl_CupomFat", SqlDbType.Decimal, 15, "Vl_CupomFat")
            .Parameters.Add("@Vl_DesFat", SqlDbType.Decimal, 15, "Vl_DesFat")
            .Parameters.Add("@Vl_InsRecDia", SqlDbType.Decimal, 15, "Vl_InsRecDia")
            .Parameters.Add("@Vl_JurosRec", SqlDbType.Decimal, 15, "Vl_JurosRec")
            .Parameters.Add("@Vl_NovInsDia", SqlDbType.Decimal, 15, "Vl_NovInsDia")
            .Parameters.Add("@Vl_PagCob", SqlDbType.Decimal, 15, "Vl_PagCob")
            .Parameters.Add("@Vl_ProvInsDia", SqlDbType.Decimal, 15, "Vl_ProvInsDia")
            .Parameters.Add("@Vl_SalAntCob", SqlDbType.Decimal, 15, "Vl_SalAntCob")
            .Parameters.Add("@Vl_SalAntCupom", SqlDbType.Decimal, 15, "Vl_SalAntCupom")
            .Parameters.Add("@Vl_SalAntProIns", SqlDbType.Decimal, 15, "Vl_SalAntProIns")
            .Parameters.Add("@Vl_SalAtuProIns", SqlDbType.Decimal, 15, "Vl_SalAtuProIns")
        End With
        Return cmd
    End Function
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef DtFecDiario As Date) As System.Data.Common.DbCommand
        Dim consulta As String = FecDiarioDALSQL._consultarSQLDelete()
        Dim cmd As SqlCommand = New SqlCommand(consulta, conexao)
        With cmd
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Dt_FecDiario", SqlDbType.DateTime, 10, "Dt_FecDiario")
        End With
        Return cmd
    End Function

    ''' <summary>
    ''' Returns a parameterless command over the fixed checksum statement; executing and wrapping
    ''' errors are left to the caller.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim consulta As String = FecDiarioDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        Return New SqlCommand(consulta, conexao)
    End Function

    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim consulta As String = FecDiarioDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
        Return New SqlCommand(consulta, conexao)
    End Function


#End Region

End Class
