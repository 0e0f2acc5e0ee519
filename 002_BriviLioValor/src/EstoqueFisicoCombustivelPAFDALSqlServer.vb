' Reads and writes physical fuel stock records for SQL Server, keyed by CdPessoaUsuaria,
' DtReferencia and NoTanque, and keeps their checksums up to date. Each public member gets its SQL
' text from EstoqueFisicoCombustivelPAFDALSQL, builds a SqlCommand on the BDados.Conexao
' connection, binds parameters, and then runs it as a reader, a scalar or a non-query. The private
' builders at the end declare the named parameters that the insert, update, delete and checksum
' members fill by name. A SqlException is wrapped in an ExecuteSqlException whose message merges
' the command's SQL and parameters, so callers get one exception type for database errors.
Imports System.Data.Common
Imports BriviLio.Valor.Comum

Public Class EstoqueFisicoCombustivelPAFDALSqlServer
    Implements IEstoqueFisicoCombustivelPAFDAL

    ''' <summary>
    ''' Returns an open reader over the stock rows matching the optional filters. For a value type,
    ''' VB's comparison with Nothing tests against the type's default, so 0 or the default Date
    ''' means "no filter". The default #12:00:00 AM# is that same default Date. The caller owns the
    ''' reader and must close it.
    ''' </summary>
    Private Function ReadIEstoqueFisicoCombustivelPAFDAL_Consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtReferencia As Date = #12:00:00 AM#, Optional ByVal NoTanque As Byte = 0) As System.Data.Common.DbDataReader Implements IEstoqueFisicoCombustivelPAFDAL._consultar
        ' The builder gets the same three arguments that decide which parameters are added below.
        ' The placeholders in the SQL it returns must therefore match those parameters, or
        ' execution fails with an undeclared-variable error.
        Dim objSQL As String = EstoqueFisicoCombustivelPAFDALSQL._consultarSQLSelect(CdPessoaUsuaria, DtReferencia, NoTanque)
        Dim objCMD As New System.Data.SqlClient.SqlCommand(objSQL, BDados.Conexao)

        ' Example: CdPessoaUsuaria = 0 adds no @CdPessoaUsuaria parameter. These filter parameters
        ' have no underscore, unlike the @Cd_PessoaUsuaria names the write commands use.
        If CdPessoaUsuaria <> Nothing Then
            With objCMD
                .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' A Date equal to the default value (year 1, midnight) counts as absent, so no
        ' @DtReferencia parameter is bound.
        If DtReferencia <> Nothing Then
            With objCMD
                .Parameters.Add("@DtReferencia", Data.SqlDbType.DateTime)
                .Parameters("@DtReferencia").Value = DtReferencia
            End With
        End If
        ' Because NoTanque is a Byte, a tank number of 0 is never bound and only 1 through 255 can
        ' filter.
        If NoTanque <> Nothing Then
            With objCMD
                ' The Byte is sent as SqlDbType.Int, which widens the value and never truncates
                ' it.
                .Parameters.Add("@NoTanque", Data.SqlDbType.Int)
                .Parameters("@NoTanque").Value = NoTanque
            End With
        End If

        Try
            ' The connection must already be open. SqlClient normally allows only one open reader
            ' per connection, so the reader must be closed before other commands run on
            ' BDados.Conexao.
            Return objCMD.ExecuteReader()
        Catch ex As SqlClient.SqlException
            ' MergeSqlEParametro combines the SQL text and the bound parameter values into the
            ' message. The original SqlException is kept as the inner exception.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(objCMD, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same parameter rules as the query method above, but uses the _obterSQLSelect text, which is
    ''' meant for one record by its full key. A zero key part still leaves its parameter out.
    ''' </summary>
    Private Function ReadIEstoqueFisicoCombustivelPAFDAL_Obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtReferencia As Date, ByRef NoTanque As Byte) As System.Data.Common.DbDataReader Implements IEstoqueFisicoCombustivelPAFDAL._obter
        Dim objSQL As String = EstoqueFisicoCombustivelPAFDALSQL._obterSQLSelect(CdPessoaUsuaria, DtReferencia, NoTanque)
        Dim objCMD As New System.Data.SqlClient.SqlCommand(objSQL, BDados.Conexao)
        ' ByRef arguments are only read here, so the caller's variables are not changed.
        If CdPessoaUsuaria <> Nothing Then
            With objCMD
                .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If DtReferencia <> Nothing Then
            With objCMD
                .Parameters.Add("@DtReferencia", Data.SqlDbType.DateTime)
                .Parameters("@DtReferencia").Value = DtReferencia
            End With
        End If
        If NoTanque <> Nothing Then
            With objCMD
                .Parameters.Add("@NoTanque", Data.SqlDbType.Int)
                .Parameters("@NoTanque").Value = NoTanque
            End With
        End If

        Try
            Return objCMD.ExecuteReader()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(objCMD, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one record from the business object. The command comes from
    ''' _consultarComandoIncluir, which has already declared all six parameters, so each one here is
    ''' only assigned a value by name.
    ''' </summary>
    Private Sub ReadIEstoqueFisicoCombustivelPAFDAL_Incluir(ByRef BDados As BancoDeDados, ByRef EstoqueFisicoCombustivelPAFBO As EstoqueFisicoCombustivelPAFBO) Implements IEstoqueFisicoCombustivelPAFDAL._incluir
        Dim objCMD As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With EstoqueFisicoCombustivelPAFBO
            ' A key part equal to its type's default (0 or the default Date) is written as SQL
            ' NULL, not as 0.
            If .CdPessoaUsuaria <> Nothing Then objCMD.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else objCMD.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            If .DtReferencia <> Nothing Then objCMD.Parameters("@Dt_Referencia").Value = .DtReferencia Else objCMD.Parameters("@Dt_Referencia").Value = Convert.DBNull
            ' Flag and quantity fields are tested with IsDBNull instead of against Nothing. A
            ' False flag or a 0 quantity is therefore stored as given, and only an actual DBNull
            ' value becomes NULL.
            If Not IsDBNull(.IcImpressaoConcluida) Then objCMD.Parameters("@Ic_ImpressaoConcluida").Value = .IcImpressaoConcluida Else objCMD.Parameters("@Ic_ImpressaoConcluida").Value = Convert.DBNull
            If .NoTanque <> Nothing Then objCMD.Parameters("@No_Tanque").Value = .NoTanque Else objCMD.Parameters("@No_Tanque").Value = Convert.DBNull
            If Not IsDBNull(.QtEstoque) Then objCMD.Parameters("@Qt_Estoque").Value = .QtEstoque Else objCMD.Parameters("@Qt_Estoque").Value = Convert.DBNull
            If Not IsDBNull(.IcSincronizado) Then objCMD.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else objCMD.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
        End With

        Try
            objCMD.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(objCMD, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Updates one record using the same value-to-NULL rules as the insert. Which row is changed
    ''' depends on how _consultarSQLUpdate uses the key parameters in its SQL.
    ''' </summary>
    Private Sub ReadIEstoqueFisicoCombustivelPAFDAL_Alterar(ByRef BDados As BancoDeDados, ByRef EstoqueFisicoCombustivelPAFBO As EstoqueFisicoCombustivelPAFBO) Implements IEstoqueFisicoCombustivelPAFDAL._alterar
        Dim objCMD As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With EstoqueFisicoCombustivelPAFBO
            If .CdPessoaUsuaria <> Nothing Then objCMD.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else objCMD.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            If .DtReferencia <> Nothing Then objCMD.Parameters("@Dt_Referencia").Value = .DtReferencia Else objCMD.Parameters("@Dt_Referencia").Value = Convert.DBNull
            If Not IsDBNull(.IcImpressaoConcluida) Then objCMD.Parameters("@Ic_ImpressaoConcluida").Value = .IcImpressaoConcluida Else objCMD.Parameters("@Ic_ImpressaoConcluida").Value = Convert.DBNull
            If .NoTanque <> Nothing Then objCMD.Parameters("@No_Tanque").Value = .NoTanque Else objCMD.Parameters("@No_Tanque").Value = Convert.DBNull
            If Not IsDBNull(.QtEstoque) Then objCMD.Parameters("@Qt_Estoque").Value = .QtEstoque Else objCMD.Parameters("@Qt_Estoque").Value = Convert.DBNull
            If Not IsDBNull(.IcSincronizado) Then objCMD.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else objCMD.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
        End With

        Try
            objCMD.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(objCMD, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by full key. The keys are assigned directly with no Nothing checks, so a 0 tank or
    ''' default date is sent as that value, not as NULL.
    ''' </summary>
    Private Sub ReadIEstoqueFisicoCombustivelPAFDAL_Excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtReferencia As Date, ByRef NoTanque As Byte) Implements IEstoqueFisicoCombustivelPAFDAL._excluir

        Dim objCMD As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, DtReferencia, NoTanque)

        ' These names must match the ones declared in _consultarComandoExcluir. Assigning a name
        ' that was not declared throws an IndexOutOfRangeException.
        objCMD.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        objCMD.Parameters("@Dt_Referencia").Value = DtReferencia
        objCMD.Parameters("@No_Tanque").Value = NoTanque

        Try
            objCMD.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(objCMD, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether a record exists for the given key, with the same optional parameter binding
    ''' as the query methods.
    ''' </summary>
    Private Function ReadIEstoqueFisicoCombustivelPAFDAL_Existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtReferencia As Date, ByRef NoTanque As Byte) As Boolean Implements IEstoqueFisicoCombustivelPAFDAL._existe
        Dim objSQL As String = EstoqueFisicoCombustivelPAFDALSQL._existeSQLSelect(CdPessoaUsuaria, DtReferencia, NoTanque)
        Dim objCMD As New System.Data.SqlClient.SqlCommand(objSQL, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With objCMD
                .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If DtReferencia <> Nothing Then
            With objCMD
                .Parameters.Add("@DtReferencia", Data.SqlDbType.DateTime)
                .Parameters("@DtReferencia").Value = DtReferencia
            End With
        End If
        If NoTanque <> Nothing Then
            With objCMD
                .Parameters.Add("@NoTanque", Data.SqlDbType.Int)
                .Parameters("@NoTanque").Value = NoTanque
            End With
        End If

        Try
            ' The scalar is converted to String. When the query returns no rows, ExecuteScalar
            ' gives Nothing, which becomes a Nothing string.
            Dim resultado As String = objCMD.ExecuteScalar

            ' VB string comparison treats Nothing as equal to String.Empty, so no rows gives
            ' False. A returned value such as 1 becomes "1" and gives True.
            If resultado <> String.Empty Then Return True Else Return False
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(objCMD, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Returns the single integer produced by the identifier query. No parameters are bound.
    ''' </summary>
    Private Function ReadIEstoqueFisicoCombustivelPAFDAL_ConsultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IEstoqueFisicoCombustivelPAFDAL._consultarIdentificador
        Dim objSQL As String = EstoqueFisicoCombustivelPAFDALSQL._consultarSQLSelectIdentificador()
        Dim objCMD As New System.Data.SqlClient.SqlCommand(objSQL, BDados.Conexao)

        Try
            ' CType of a Nothing scalar, as from an empty result set, yields 0. A numeric scalar
            ' of another type is narrowed to Int32.
            Return CType(objCMD.ExecuteScalar, Int32)
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(objCMD, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Returns the stored checksum number for one key. Parameters are bound the same optional way
    ''' as in the query methods.
    ''' </summary>
    Private Function ReadIEstoqueFisicoCombustivelPAFDAL_ObterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtReferencia As Date, ByRef NoTanque As Byte) As Integer Implements IEstoqueFisicoCombustivelPAFDAL._obterNoCheckSum
        Dim objSQL As String = EstoqueFisicoCombustivelPAFDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, DtReferencia, NoTanque)
        Dim objCMD As New System.Data.SqlClient.SqlCommand(objSQL, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With objCMD
                .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If DtReferencia <> Nothing Then
            With objCMD
                .Parameters.Add("@DtReferencia", Data.SqlDbType.DateTime)
                .Parameters("@DtReferencia").Value = DtReferencia
            End With
        End If
        If NoTanque <> Nothing Then
            With objCMD
                .Parameters.Add("@NoTanque", Data.SqlDbType.Int)
                .Parameters("@NoTanque").Value = NoTanque
            End With
        End If

        Try
            ' The command runs twice: once to test for DBNull and once to read the value. Return
            ' Nothing in an Integer function gives 0, so a NULL checksum comes back as 0.
            If IsDBNull(objCMD.ExecuteScalar) = True Then Return Nothing

            ' This second execution reads the value again, so a change between the two calls is
            ' seen only here. No rows also yields 0 through CType.
            Return CType(objCMD.ExecuteScalar, Int32)
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(objCMD, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Recomputes the checksum of one record. Only the three key parts are bound, using the same
    ''' default-to-NULL rule as insert and update.
    ''' </summary>
    Private Sub ReadIEstoqueFisicoCombustivelPAFDAL_AtualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef EstoqueFisicoCombustivelPAFBO As EstoqueFisicoCombustivelPAFBO) Implements IEstoqueFisicoCombustivelPAFDAL._atualizarCheckSumDeRegistroPAF
        Dim objCMD As System.Data.Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With EstoqueFisicoCombustivelPAFBO
            ' The object's non-key fields are ignored. The statement text from
            ' _selectUpDateCheckSumDeRegistroPAFSQL determines what is recalculated.
            If .CdPessoaUsuaria <> Nothing Then objCMD.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else objCMD.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            If .DtReferencia <> Nothing Then objCMD.Parameters("@Dt_Referencia").Value = .DtReferencia Else objCMD.Parameters("@Dt_Referencia").Value = Convert.DBNull
            If .NoTanque <> Nothing Then objCMD.Parameters("@No_Tanque").Value = .NoTanque Else objCMD.Parameters("@No_Tanque").Value = Convert.DBNull
        End With

        Try
            objCMD.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(objCMD, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the whole-table checksum update with no parameters. This is the table-level counterpart
    ''' of the per-record method above.
    ''' </summary>
    Private Sub ReadIEstoqueFisicoCombustivelPAFDAL_AtualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IEstoqueFisicoCombustivelPAFDAL._atualizarCheckSumDeTabelaPAF
        Dim objCMD As System.Data.Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            objCMD.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(objCMD, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the validation query's first value compares equal to zero. Any other
    ''' value returns False.
    ''' </summary>
    Private Function ReadIEstoqueFisicoCombustivelPAFDAL_ValidarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IEstoqueFisicoCombustivelPAFDAL._validarCheckSumDeTabelaPAF
        Dim objSQL As String = EstoqueFisicoCombustivelPAFDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim objCMD As New SqlClient.SqlCommand(objSQL, BDados.Conexao)
        Dim resultado As Boolean = False

        Try
            ' ExecuteScalar returns Object, so this comparison is late-bound. For example, a
            ' scalar of 0 sets True and a scalar of 3 leaves False.
            If objCMD.ExecuteScalar = 0 Then resultado = True
            Return resultado
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(objCMD, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validates the checksum of one record. Its parameters are declared here, not in a builder,
    ''' and they use the underscored names the validation SQL expects.
    ''' </summary>
    Private Function ReadIEstoqueFisicoCombustivelPAFDAL_ValidarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef EstoqueFisicoCombustivelPAFBO As EstoqueFisicoCombustivelPAFBO) As Boolean Implements IEstoqueFisicoCombustivelPAFDAL._validarCheckSumDeRegistroPAF
        Dim objSQL As String = EstoqueFisicoCombustivelPAFDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim objCMD As New SqlClient.SqlCommand(objSQL, BDados.Conexao)
        Dim resultado As Boolean

        ' Add(name, type, size, sourceColumn) declares the parameter. Its value is assigned
        ' separately below.
        objCMD.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        objCMD.Parameters.Add("@Dt_Referencia", SqlDbType.DateTime, 10, "Dt_Referencia")
        objCMD.Parameters.Add("@No_Tanque", SqlDbType.Int, 10, "No_Tanque")

        With EstoqueFisicoCombustivelPAFBO
            ' A default key part is sent as NULL, so a record with tank 0 is validated against
            ' NULL rather than 0.
            If .CdPessoaUsuaria <> Nothing Then objCMD.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else objCMD.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            If .DtReferencia <> Nothing Then objCMD.Parameters("@Dt_Referencia").Value = .DtReferencia Else objCMD.Parameters("@Dt_Referencia").Value = Convert.DBNull
            If .NoTanque <> Nothing Then objCMD.Parameters("@No_Tanque").Value = .NoTanque Else objCMD.Parameters("@No_Tanque").Value = Convert.DBNull
        End With

        Try
            ' resultado starts as False, so it becomes True only when the scalar equals zero.
            If objCMD.ExecuteScalar = 0 Then resultado = True
            Return resultado
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(objCMD, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Builds the insert command with all six parameters declared and no values. Incluir then
    ''' assigns each one by name, so the names here, in Incluir and in the insert SQL must stay
    ''' identical.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim objSQL As String = EstoqueFisicoCombustivelPAFDALSQL._consultarSQLInsert()
        Dim objCMD As New SqlClient.SqlCommand(objSQL, conexao)

        ' The last argument maps each parameter to a source column name. Only the Value assigned
        ' later is sent.
        objCMD.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        objCMD.Parameters.Add("@Dt_Referencia", SqlDbType.DateTime, 10, "Dt_Referencia")
        objCMD.Parameters.Add("@Ic_ImpressaoConcluida", SqlDbType.Bit, 6, "Ic_ImpressaoConcluida")
        objCMD.Parameters.Add("@No_Tanque", SqlDbType.Int, 10, "No_Tanque")
        objCMD.Parameters.Add("@Qt_Estoque", SqlDbType.Decimal, 15, "Qt_Estoque")
        objCMD.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return objCMD
    End Function

    ''' <summary>
    ''' Declares the same six parameters as the insert builder. Only the SQL text differs, so a new
    ''' field must be added to both builders and to both value-binding blocks.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim objSQL As String = EstoqueFisicoCombustivelPAFDALSQL._consultarSQLUpdate()
        Dim objCMD As New SqlClient.SqlCommand(objSQL, conexao)

        objCMD.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        objCMD.Parameters.Add("@Dt_Referencia", SqlDbType.DateTime, 10, "Dt_Referencia")
        objCMD.Parameters.Add("@Ic_ImpressaoConcluida", SqlDbType.Bit, 6, "Ic_ImpressaoConcluida")
        objCMD.Parameters.Add("@No_Tanque", SqlDbType.Int, 10, "No_Tanque")
        objCMD.Parameters.Add("@Qt_Estoque", SqlDbType.Decimal, 15, "Qt_Estoque")
        objCMD.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return objCMD
    End Function

    ''' <summary>
    ''' Declares only the three key parameters for the delete statement. Excluir fills their values
    ''' after this method returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef DtReferencia As Date, ByRef NoTanque As Byte) As System.Data.Common.DbCommand
        Dim objSQL As String = EstoqueFisicoCombustivelPAFDALSQL._consultarSQLDelete()
        Dim objCMD As New SqlClient.SqlCommand(objSQL, conexao)

        objCMD.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        objCMD.Parameters.Add("@Dt_Referencia", SqlDbType.DateTime, 10, "Dt_Referencia")
        objCMD.Parameters.Add("@No_Tanque", SqlDbType.Int, 10, "No_Tanque")


        Return objCMD
    End Function

    ''' <summary>
    ''' Builds the per-record checksum update with the three key parameters.
    ''' AtualizarCheckSumDeRegistroPAF fills those parameters by name.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim objSQL As String = EstoqueFisicoCombustivelPAFDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim objCMD As New SqlClient.SqlCommand(objSQL, conexao)

        objCMD.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        objCMD.Parameters.Add("@Dt_Referencia", SqlDbType.DateTime, 10, "Dt_Referencia")
        objCMD.Parameters.Add("@No_Tanque", SqlDbType.Int, 10, "No_Tanque")

        Return objCMD
    End Function

    ''' <summary>
    ''' Wraps the table-wide checksum update text in a command with no parameters, bound to the
    ''' given connection.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim objSQL As String = EstoqueFisicoCombustivelPAFDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim objCMD As New SqlClient.SqlCommand(objSQL, conexao)

        Return objCMD
    End Function


End Class
