' Reads and writes IBPT tax rate rows on SQL Server through the IImpostoIBPTDAL contract, using
' the connection held by the BancoDeDados it is given and never opening or closing that connection
' itself. Query methods get their SQL text from ImpostoIBPTDALSQL and bind only those key filters
' that differ from their "not given" values. Insert and update use builders at the bottom of the
' class that declare every parameter up front; the caller then fills those parameters from an
' ImpostoIBPTBO. Every database call turns a SqlException into an ExecuteSqlException that carries
' the command's parameters. Readers returned by the select methods stay open on the shared
' connection, so callers should close them before issuing another command there unless the
' connection allows multiple active result sets.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

Public Class ImpostoIBPTDALSqlServer
    Implements IImpostoIBPTDAL
#Region "Select"
    Private Function _consultar(ByRef BDados As BancoDeDados,
                         Optional ByVal CdNCM As Integer = 0,
                         Optional ByVal CdUF As Integer = 0,
                         Optional ByVal NoEx As Integer = 0,
                         Optional ByVal NoTipo As Integer = -1) As DbDataReader Implements IImpostoIBPTDAL._consultar
        ' The SQL text is built from the same four arguments as the bindings below, so both must
        ' agree on which placeholders exist; a placeholder in the text with no bound parameter
        ' fails when the command runs.
        Dim sql = ImpostoIBPTDALSQL._consultarSQLSelect(CdNCM, CdUF, NoEx, NoTipo)
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        If CdNCM <> 0 Then
            With cmd
                .Parameters.Add("@CdNCM", SqlDbType.Int)
                .Parameters("@CdNCM").Value = CdNCM
            End With

        End If
        If CdUF <> 0 Then
            With cmd
                .Parameters.Add("@CdUF", SqlDbType.Int)
                .Parameters("@CdUF").Value = CdUF
            End With

        End If
        If NoEx <> 0 Then
            With cmd
                .Parameters.Add("@NoEx", SqlDbType.Int)
                .Parameters("@NoEx").Value = NoEx
            End With

        End If
        ' Here -1 means "not given", unlike the other keys, where 0 does.
        If NoTipo <> -1 Then
            With cmd
                .Parameters.Add("@NoTipo", SqlDbType.Int)
                .Parameters("@NoTipo").Value = NoTipo
            End With

        End If

        Try
            ' The reader goes to the caller, who owns it and must close it; the command is not
            ' disposed here.
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            ' The SQL error is rewrapped with a message merged from the command's parameters, and
            ' the original is kept as the inner exception, so the failure report includes the
            ' values that were sent.
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Uses the same binding rules as _consultar, but the signature requires all four keys. Passing
    ''' 0 (or -1 for NoTipo) still drops that key from the parameter list. The ByRef arguments are
    ''' only read.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados,
                            ByRef CdNCM As Integer,
                            ByRef CdUF As Integer,
                            ByRef NoEx As Integer,
                            ByRef NoTipo As Integer
                           ) As DbDataReader Implements IImpostoIBPTDAL._obter
        Dim sql = ImpostoIBPTDALSQL._obterSQLSelect(CdNCM, CdUF, NoEx, NoTipo)
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        If CdNCM <> 0 Then
            With cmd
                .Parameters.Add("@CdNCM", SqlDbType.Int)
                .Parameters("@CdNCM").Value = CdNCM
            End With

        End If
        If CdUF <> 0 Then
            With cmd
                .Parameters.Add("@CdUF", SqlDbType.Int)
                .Parameters("@CdUF").Value = CdUF
            End With

        End If
        If NoEx <> 0 Then
            With cmd
                .Parameters.Add("@NoEx", SqlDbType.Int)
                .Parameters("@NoEx").Value = NoEx
            End With

        End If
        If NoTipo <> -1 Then
            With cmd
                .Parameters.Add("@NoTipo", SqlDbType.Int)
                .Parameters("@NoTipo").Value = NoTipo
            End With

        End If

        Try
            ' As in _consultar, the open reader belongs to the caller.
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
#End Region

#Region "Incluir"
    ''' <summary>
    ''' Inserts one row from the business object using the command prepared by
    ''' _consultarComandoIncluir. Its parameters already exist, so only their values are set here. A
    ''' CdNCM or CdUF of 0 is stored as NULL; for example, a row with CdUF = 0 is inserted with
    ''' Cd_UF NULL. The other fields become NULL only when they hold DBNull.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ImpostoIBPTBO As ImpostoIBPTBO) Implements IImpostoIBPTDAL._incluir
        Dim cmd As DbCommand
        cmd = _consultarComandoIncluir(BDados.Conexao)
        With ImpostoIBPTBO
            'Identificador
            If .CdNCM <> 0 Then
                cmd.Parameters("@Cd_NCM").Value = .CdNCM
            Else
                cmd.Parameters("@Cd_NCM").Value = Convert.DBNull
            End If
            If .CdUF <> 0 Then
                cmd.Parameters("@Cd_UF").Value = .CdUF
            Else
                cmd.Parameters("@Cd_UF").Value = Convert.DBNull
            End If
            ' IsDBNull is true only for DBNull.Value, so a plain 0 or False here is sent as a real
            ' value, not NULL.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEx) Then
                cmd.Parameters("@No_Ex").Value = .NoEx
            Else
                cmd.Parameters("@No_Ex").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipo) Then
                cmd.Parameters("@No_Tipo").Value = .NoTipo
            Else
                cmd.Parameters("@No_Tipo").Value = Convert.DBNull
            End If
            If Not IsDBNull(.TxAliquotaEstadual) Then
                cmd.Parameters("@Tx_AliquotaEstadual").Value = .TxAliquotaEstadual
            Else
                cmd.Parameters("@Tx_AliquotaEstadual").Value = Convert.DBNull
            End If
            If Not IsDBNull(.TxAliquotaFederalSeProdutoImportado) Then
                cmd.Parameters("@Tx_AliquotaFederalSeProdutoImportado").Value = .TxAliquotaFederalSeProdutoImportado
            Else
                cmd.Parameters("@Tx_AliquotaFederalSeProdutoImportado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.TxAliquotaFederalSeProdutoNacional) Then
                cmd.Parameters("@Tx_AliquotaFederalSeProdutoNacional").Value = .TxAliquotaFederalSeProdutoNacional
            Else
                cmd.Parameters("@Tx_AliquotaFederalSeProdutoNacional").Value = Convert.DBNull
            End If
            If Not IsDBNull(.TxAliquotaMunicipal) Then
                cmd.Parameters("@Tx_AliquotaMunicipal").Value = .TxAliquotaMunicipal
            Else
                cmd.Parameters("@Tx_AliquotaMunicipal").Value = Convert.DBNull
            End If
        End With
        Try
            ' The affected-row count from ExecuteNonQuery is discarded.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
#End Region
#Region "Alterar"
    ''' <summary>
    ''' This is the update counterpart of _incluir. The same nine parameters are filled by the same
    ''' rules, including key values of 0 becoming NULL. The affected-row count is discarded, so an
    ''' update that matches no row raises nothing here.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ImpostoIBPTBO As ImpostoIBPTBO) Implements IImpostoIBPTDAL._alterar
        Dim cmd As DbCommand
        cmd = _consultarComandoAtualizar(BDados.Conexao)
        With ImpostoIBPTBO
            'Identificador
            If .CdNCM <> 0 Then
                cmd.Parameters("@Cd_NCM").Value = .CdNCM
            Else
                cmd.Parameters("@Cd_NCM").Value = Convert.DBNull
            End If
            If .CdUF <> 0 Then
                cmd.Parameters("@Cd_UF").Value = .CdUF
            Else
                cmd.Parameters("@Cd_UF").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEx) Then
                cmd.Parameters("@No_Ex").Value = .NoEx
            Else
                cmd.Parameters("@No_Ex").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipo) Then
                cmd.Parameters("@No_Tipo").Value = .NoTipo
            Else
                cmd.Parameters("@No_Tipo").Value = Convert.DBNull
            End If
            If Not IsDBNull(.TxAliquotaEstadual) Then
                cmd.Parameters("@Tx_AliquotaEstadual").Value = .TxAliquotaEstadual
            Else
                cmd.Parameters("@Tx_AliquotaEstadual").Value = Convert.DBNull
            End If
            If Not IsDBNull(.TxAliquotaFederalSeProdutoImportado) Then
                cmd.Parameters("@Tx_AliquotaFederalSeProdutoImportado").Value = .TxAliquotaFederalSeProdutoImportado
            Else
                cmd.Parameters("@Tx_AliquotaFederalSeProdutoImportado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.TxAliquotaFederalSeProdutoNacional) Then
                cmd.Parameters("@Tx_AliquotaFederalSeProdutoNacional").Value = .TxAliquotaFederalSeProdutoNacional
            Else
                cmd.Parameters("@Tx_AliquotaFederalSeProdutoNacional").Value = Convert.DBNull
            End If
            If Not IsDBNull(.TxAliquotaMunicipal) Then
                cmd.Parameters("@Tx_AliquotaMunicipal").Value = .TxAliquotaMunicipal
            Else
                cmd.Parameters("@Tx_AliquotaMunicipal").Value = Convert.DBNull
            End If
        End With
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
#End Region
#Region "Excluir"
    ''' <summary>
    ''' Unlike the select methods, every key is bound exactly as passed: 0 is sent as 0 and a NoTipo
    ''' of -1 as -1, never as NULL or as an omitted parameter.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados,
                         ByRef CdNCM As Integer,
                         ByRef CdUF As Integer,
                         ByRef NoEx As Integer,
                         ByRef NoTipo As Integer) Implements IImpostoIBPTDAL._excluir
        Dim cmd As DbCommand
        ' The builder only declares the four parameters; their values are assigned just below.
        cmd = _consultarComandoExcluir(BDados.Conexao, CdNCM, CdUF, NoEx, NoTipo)
        With cmd
            .Parameters("@Cd_NCM").Value = CdNCM
            .Parameters("@Cd_UF").Value = CdUF
            .Parameters("@No_Ex").Value = NoEx
            .Parameters("@No_Tipo").Value = NoTipo
            Try
                .ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
            Catch ex As Exception
                Throw ex
            End Try

        End With
    End Sub
#End Region

#Region "Existe"
    ''' <summary>
    ''' Reports whether a row matching the given keys exists, binding filters by the same sentinel
    ''' rules as _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados,
                             ByRef CdNCM As Integer,
                             ByRef CdUF As Integer,
                             ByRef NoEx As Integer,
                             ByRef NoTipo As Integer) As Boolean Implements IImpostoIBPTDAL._existe
        Dim sql = ImpostoIBPTDALSQL._existeSQLSelect(CdNCM, CdUF, NoEx, NoTipo)
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        If CdNCM <> 0 Then
            With cmd
                .Parameters.Add("@CdNCM", SqlDbType.Int)
                .Parameters("@CdNCM").Value = CdNCM
            End With

        End If
        If CdUF <> 0 Then
            With cmd
                .Parameters.Add("@CdUF", SqlDbType.Int)
                .Parameters("@CdUF").Value = CdUF
            End With

        End If
        If NoEx <> 0 Then
            With cmd
                .Parameters.Add("@NoEx", SqlDbType.Int)
                .Parameters("@NoEx").Value = NoEx
            End With

        End If
        If NoTipo <> -1 Then
            With cmd
                .Parameters.Add("@NoTipo", SqlDbType.Int)
                .Parameters("@NoTipo").Value = NoTipo
            End With

        End If


        Dim r As String
        Try
            ' The scalar is converted to String. When the query returns no row, ExecuteScalar
            ' yields Nothing, which VB string equality treats as equal to String.Empty, so a
            ' missing row gives False. Any non-empty first value, for example 7 becoming "7",
            ' gives True.
            r = cmd.ExecuteScalar()
            If r = String.Empty Then
                Return False
            End If
            Return True
        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Extras"
    ''' <summary>
    ''' Returns the single value of the identifier query, implicitly converted to Integer.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IImpostoIBPTDAL._consultarIdentificador
        Dim sql = ImpostoIBPTDALSQL._consultarSQLSelectIdentificador()
        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        Try
            Return cmd.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Looks up the stored checksum for the row chosen by the keys, binding them by the same
    ''' sentinel rules as _consultar. A DBNull scalar is reported as 0.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                                      ByRef CdNCM As Integer,
                                      ByRef CdUF As Integer,
                                      ByRef NoEx As Integer,
                                      ByRef NoTipo As Integer) As Integer Implements IImpostoIBPTDAL._obterNoCheckSum
        Dim sql = ImpostoIBPTDALSQL._obterNoCheckSumSQLSelect(CdNCM, CdUF, NoEx, NoTipo)
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        If CdNCM <> 0 Then
            With cmd
                .Parameters.Add("@CdNCM", SqlDbType.Int)
                .Parameters("@CdNCM").Value = CdNCM
            End With

        End If
        If CdUF <> 0 Then
            With cmd
                .Parameters.Add("@CdUF", SqlDbType.Int)
                .Parameters("@CdUF").Value = CdUF
            End With

        End If
        If NoEx <> 0 Then
            With cmd
                .Parameters.Add("@NoEx", SqlDbType.Int)
                .Parameters("@NoEx").Value = NoEx
            End With

        End If
        If NoTipo <> -1 Then
            With cmd
                .Parameters.Add("@NoTipo", SqlDbType.Int)
                .Parameters("@NoTipo").Value = NoTipo
            End With

        End If

        Try
            ' The query is executed once for the DBNull test and again to produce the returned
            ' value, so on the non-null path it runs twice.
            If IsDBNull(cmd.ExecuteScalar()) Then
                Return 0
            End If
            Return cmd.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ImpostoIBPTBO As ImpostoIBPTBO) Implements IImpostoIBPTDAL._atualizarCheckSumDeRegistroPAF
        Dim cmd As DbCommand
        cmd = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With ImpostoIBPTBO
            If .CdNCM <> 0 Then
                cmd.Parameters("@Cd_ImpostoIBPT").Value = .CdNCM
            Else
                cmd.Parameters("@Cd_ImpostoIBPT").Value = Convert.DBNull
            End If
        End With
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Runs the table-level checksum update through the parameterless command from
    ''' _obterComandoAtualizarCheckSumDeTabelaPAF.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IImpostoIBPTDAL._atualizarCheckSumDeTabelaPAF
        Dim cmd As DbCommand
        cmd = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when the validation query's scalar equals 0; any other number, for example
    ''' 3, gives False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IImpostoIBPTDAL._validarCheckSumDeTabelaPAF
        Dim sql = ImpostoIBPTDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        Dim result As Boolean = False
        Try
            If cmd.ExecuteScalar = 0 Then
                result = True
            End If
            Return result
        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ImpostoIBPTBO As ImpostoIBPTBO) As Boolean Implements IImpostoIBPTDAL._validarCheckSumDeRegistroPAF
        Dim sql = ImpostoIBPTDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        ' result starts as False, so any non-zero scalar returns False.
        Dim result As Boolean
        cmd.Parameters.Add("@Cd_ImpostoIBPT", SqlDbType.Int, 10, "Cd_ImpostoIBPT")
        With ImpostoIBPTBO
            If .CdNCM <> 0 Then
                cmd.Parameters("@Cd_ImpostoIBPT").Value = .CdNCM
            Else
                cmd.Parameters("@Cd_ImpostoIBPT").Value = Convert.DBNull
            End If
        End With
        Try
            If cmd.ExecuteScalar = 0 Then
                result = True
            End If
            Return result
        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Executes the statement from _apagarTodosRegistroImpostoIBPTSQL with no key filter bound.
    ''' </summary>
    Private Sub _apagarTodosRegistroImpostoIBPT(ByRef BDados As BancoDeDados) Implements IImpostoIBPTDAL._apagarTodosRegistroImpostoIBPT
        Dim sql = ImpostoIBPTDALSQL._apagarTodosRegistroImpostoIBPTSQL()
        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Runs the statement from _zerarTabelaIBPTDieselSQL with no parameters.
    ''' </summary>
    Private Sub _zerarTabelaIBPTDiesel(ByRef BDados As BancoDeDados) Implements IImpostoIBPTDAL._zerarTabelaIBPTDiesel
        Dim sql = ImpostoIBPTDALSQL._zerarTabelaIBPTDieselSQL()
        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region
#Region "Metodos Privados que criam a 'Estrutura' do comando"
    ''' <summary>
    ''' Builds the insert command with all nine parameters declared but no values set; the caller
    ''' must set every value before executing. The fourth argument of each Add is the parameter's
    ''' source column name, which SqlClient uses when the command is driven from DataRow data.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = ImpostoIBPTDALSQL._consultarSQLInsert
        Dim cmd As New SqlCommand(sql, conexao)
        With cmd.Parameters
            .Add("@Cd_NCM", SqlDbType.Int, 10, "Cd_NCM")
            .Add("@Cd_UF", SqlDbType.Int, 10, "Cd_UF")
            ' Ic_Sincronizado is declared as Bit, so the value assigned to it must convert to a
            ' boolean.
            .Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Add("@No_Ex", SqlDbType.Int, 10, "No_Ex")
            .Add("@No_Tipo", SqlDbType.Int, 10, "No_Tipo")
            ' The Decimal parameters declare no precision or scale here, so SqlClient infers both
            ' from the assigned value.
            .Add("@Tx_AliquotaEstadual", SqlDbType.Decimal, 15, "Tx_AliquotaEstadual")
            .Add("@Tx_AliquotaFederalSeProdutoImportado", SqlDbType.Decimal, 15, "Tx_AliquotaFederalSeProdutoImportado")
            .Add("@Tx_AliquotaFederalSeProdutoNacional", SqlDbType.Decimal, 15, "Tx_AliquotaFederalSeProdutoNacional")
            .Add("@Tx_AliquotaMunicipal", SqlDbType.Decimal, 15, "Tx_AliquotaMunicipal")
        End With

        Return cmd
    End Function
    ''' <summary>
    ''' Mirrors _consultarComandoIncluir with the update SQL. The parameter names must stay
    ''' identical to the insert builder's, because _alterar fills them by name.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = ImpostoIBPTDALSQL._consultarSQLUpdate

        Dim cmd As New SqlCommand(sql, conexao)
        With cmd.Parameters
            .Add("@Cd_NCM", SqlDbType.Int, 10, "Cd_NCM")
            .Add("@Cd_UF", SqlDbType.Int, 10, "Cd_UF")
            .Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Add("@No_Ex", SqlDbType.Int, 10, "No_Ex")
            .Add("@No_Tipo", SqlDbType.Int, 10, "No_Tipo")
            .Add("@Tx_AliquotaEstadual", SqlDbType.Decimal, 15, "Tx_AliquotaEstadual")
            .Add("@Tx_AliquotaFederalSeProdutoImportado", SqlDbType.Decimal, 15, "Tx_AliquotaFederalSeProdutoImportado")
            .Add("@Tx_AliquotaFederalSeProdutoNacional", SqlDbType.Decimal, 15, "Tx_AliquotaFederalSeProdutoNacional")
            .Add("@Tx_AliquotaMunicipal", SqlDbType.Decimal, 15, "Tx_AliquotaMunicipal")
        End With

        Return cmd
    End Function
    ''' <summary>
    ''' Declares only the four key parameters, with no values; _excluir assigns them.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdNCM As Integer, ByRef CdUF As Integer, ByRef NoEx As Integer, ByRef NoTipo As Integer) As DbCommand
        Dim sql As String = ImpostoIBPTDALSQL._consultarSQLDelete

        Dim cmd As New SqlCommand(sql, conexao)
        With cmd.Parameters
            .Add("@Cd_NCM", SqlDbType.Int, 10, "Cd_NCM")
            .Add("@Cd_UF", SqlDbType.Int, 10, "Cd_UF")
            .Add("@No_Ex", SqlDbType.Int, 10, "No_Ex")
            .Add("@No_Tipo", SqlDbType.Int, 10, "No_Tipo")
        End With

        Return cmd
    End Function
    ''' <summary>
    ''' Builds a single-parameter command for the per-row checksum update;
    ''' _atualizarCheckSumDeRegistroPAF sets the parameter's value.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = ImpostoIBPTDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        Dim cmd As New SqlCommand(sql, conexao)

        cmd.Parameters.Add("@Cd_ImpostoIBPT", SqlDbType.Int, 10, "Cd_ImpostoIBPT")


        Return cmd
    End Function
    ''' <summary>
    ''' Declares no parameters, so the table checksum SQL it runs must take none.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = ImpostoIBPTDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
        Dim cmd As New SqlCommand(sql, conexao)
        Return cmd
    End Function

#End Region

End Class
