' Maps model ECF records to a SQL Server database: it reads them as open data readers, inserts,
' updates, deletes and checks for rows, fetches an identifier, and keeps and validates PAF
' checksums per record and per table. Each interface method gets its SQL text from
' ModeloECFDALSQL, builds a SqlCommand on the connection held by the BancoDeDados it is given,
' binds values and runs it. Write and checksum commands come from private factory functions that
' only declare parameters; the calling method then fills their values. Every SqlException is
' wrapped in ExecuteSqlException with text merged from the command and the error.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Transactions

Imports BriviLio.Valor.Comum


''' <summary>
''' Holds no fields, so each call works only on the connection of the BancoDeDados passed in, and
''' connection lifetime is left to that object.
''' </summary>
Public Class ModeloECFDALSqlServer
    Implements IModeloECFDAL


    ''' <summary>
    ''' The code is passed both to the SQL builder and to the parameter binding, so the SQL text and
    ''' the bound parameter follow from the same value.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdModeloECF As Integer = 0) As Data.Common.DbDataReader Implements IModeloECFDAL._consultar

        Dim vSql As String

        vSql = ModeloECFDALSQL._consultarSQLSelect(CdModeloECF)

        Dim vComando As New SqlCommand(vSql, BDados.Conexao)

        ' A zero code adds no @CdModeloECF parameter at all, so the command runs with only what
        ' the SQL text itself needs.
        If CdModeloECF <> 0 Then
            With vComando
                .Parameters.Add("@CdModeloECF", SqlDbType.Int)
                .Parameters("@CdModeloECF").Value = CdModeloECF
            End With
        End If

        Try
            ' The reader is returned still open on the shared connection, so the caller must read
            ' it and close it before that connection can run another command.
            Return vComando.ExecuteReader
        Catch ex As SqlException
            ' The wrapper carries the SQL and parameter values merged into its message and keeps
            ' the original SqlException as the inner exception; any other exception is thrown
            ' again.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(vComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try


    End Function

    ''' <summary>
    ''' Follows the same steps as _consultar, but with SQL from _obterSQLSelect: zero means no bound
    ''' parameter, and an open reader is returned.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdModeloECF As Integer) As Data.Common.DbDataReader Implements IModeloECFDAL._obter

        Dim vSql As String

        vSql = ModeloECFDALSQL._obterSQLSelect(CdModeloECF)

        Dim vComando As New SqlCommand(vSql, BDados.Conexao)

        If CdModeloECF <> 0 Then
            With vComando
                .Parameters.Add("@CdModeloECF", SqlDbType.Int)
                .Parameters("@CdModeloECF").Value = CdModeloECF
            End With
        End If

        Try
            Return vComando.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(vComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Fills the insert command built by _consultarComandoIncluir from the business object's
    ''' properties and runs it, returning nothing about rows affected.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ModeloECFBO As ModeloECFBO) Implements IModeloECFDAL._incluir

        Dim vComando As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With ModeloECFBO

            ' A code of 0 is sent as database NULL rather than as 0, so the insert SQL receives no
            ' key value in that case.
            If Not .CdModeloECF = 0 Then
                vComando.Parameters("@Cd_ModeloECF").Value = .CdModeloECF
            Else
                vComando.Parameters("@Cd_ModeloECF").Value = Convert.DBNull
            End If

            If Not .DsModeloECF Is Nothing Then
                vComando.Parameters("@Ds_ModeloECF").Value = .DsModeloECF
            Else
                vComando.Parameters("@Ds_ModeloECF").Value = Convert.DBNull
            End If

            ' Only a DBNull flag becomes NULL; any other value, including False, is sent as given.
            If Not IsDBNull(.IcSincronizado) Then
                vComando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                vComando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

        End With

        Try
            vComando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(vComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Uses the same property-to-parameter rules as _incluir (zero code, Nothing description and
    ''' DBNull flag all become NULL), but against the update command.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ModeloECFBO As ModeloECFBO) Implements IModeloECFDAL._alterar

        Dim vComando As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With ModeloECFBO

            If Not .CdModeloECF = 0 Then
                vComando.Parameters("@Cd_ModeloECF").Value = .CdModeloECF
            Else
                vComando.Parameters("@Cd_ModeloECF").Value = Convert.DBNull
            End If

            If Not .DsModeloECF Is Nothing Then
                vComando.Parameters("@Ds_ModeloECF").Value = .DsModeloECF
            Else
                vComando.Parameters("@Ds_ModeloECF").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                vComando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                vComando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

        End With

        Try
            vComando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(vComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' The code is bound as given, with no zero check, so a code of 0 is sent as 0 and not as NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdModeloECF As Int32) Implements IModeloECFDAL._excluir

        Dim vComando As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdModeloECF)

        vComando.Parameters("@Cd_ModeloECF").Value = CdModeloECF

        Try
            vComando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(vComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Runs a scalar query and reports True when it yields a non-empty string.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdModeloECF As Int32) As Boolean Implements IModeloECFDAL._existe

        Dim vSql As String

        vSql = ModeloECFDALSQL._existeSQLSelect(CdModeloECF)

        Dim vComando As New SqlCommand(vSql, BDados.Conexao)

        Dim vResultado As String

        If CdModeloECF <> 0 Then
            With vComando
                .Parameters.Add("@CdModeloECF", SqlDbType.Int)
                .Parameters("@CdModeloECF").Value = CdModeloECF
            End With
        End If

        Try
            ' When no row comes back ExecuteScalar yields Nothing, which VB string comparison
            ' treats as equal to String.Empty, so the method returns False; any other returned
            ' value is converted to text first.
            vResultado = vComando.ExecuteScalar
            If vResultado <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(vComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Takes no parameters; the scalar result is converted implicitly to Integer on return.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IModeloECFDAL._consultarIdentificador

        Dim vSql As String

        vSql = ModeloECFDALSQL._consultarSQLSelectIdentificador
        Dim vComando As New SqlCommand(vSql, BDados.Conexao)

        Try
            Return vComando.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(vComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Reads the stored checksum for one code, binding the parameter only when the code is
    ''' non-zero.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdModeloECF As Integer) As Integer Implements IModeloECFDAL._obterNoCheckSum

        Dim vSql As String

        vSql = ModeloECFDALSQL._obterNoCheckSumSQLSelect(CdModeloECF)

        Dim vComando As New SqlCommand(vSql, BDados.Conexao)

        If CdModeloECF <> 0 Then
            With vComando
                .Parameters.Add("@CdModeloECF", SqlDbType.Int)
                .Parameters("@CdModeloECF").Value = CdModeloECF
            End With
        End If

        Try
            ' A NULL checksum is reported as 0; otherwise the query is run again and that second
            ' result is converted to Integer.
            If IsDBNull(vComando.ExecuteScalar) Then
                Return 0
            Else
                Return vComando.ExecuteScalar
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(vComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Recomputes the stored checksum of one record; a code of 0 is bound as NULL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ModeloECFBO As ModeloECFBO) Implements IModeloECFDAL._atualizarCheckSumDeRegistroPAF

        Dim vComando As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With ModeloECFBO

            If Not .CdModeloECF = 0 Then
                vComando.Parameters("@Cd_ModeloECF").Value = .CdModeloECF
            Else
                vComando.Parameters("@Cd_ModeloECF").Value = Convert.DBNull
            End If

        End With

        Try
            vComando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(vComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Runs the table-wide checksum update, which has no parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IModeloECFDAL._atualizarCheckSumDeTabelaPAF

        Dim vComando As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            vComando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(vComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Reports True only when the validation query returns 0; for example, a result of 0 gives True
    ''' and a result of 3 leaves the default False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IModeloECFDAL._validarCheckSumDeTabelaPAF

        Dim vSql As String

        vSql = ModeloECFDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        Dim vComando As New SqlCommand(vSql, BDados.Conexao)

        Dim vResultado As Boolean = False

        Try
            ' The scalar is compared with 0 through implicit conversion.
            If vComando.ExecuteScalar = 0 Then
                vResultado = True
            End If

            Return vResultado

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(vComando, ex), ex)
        Catch ex As Exception
            Throw ex

        End Try
    End Function

    ''' <summary>
    ''' Same test as the table check, but for one record, bound by its code.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ModeloECFBO As ModeloECFBO) As Boolean Implements IModeloECFDAL._validarCheckSumDeRegistroPAF

        Dim vSql As String

        vSql = ModeloECFDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        Dim vComando As New SqlCommand(vSql, BDados.Conexao)

        ' Not set explicitly, so it keeps the Boolean default False unless the query returns 0.
        Dim vResultado As Boolean

        ' Parameter names for the checksum and write commands use an underscore (@Cd_ModeloECF),
        ' unlike the @CdModeloECF used by the select methods.
        vComando.Parameters.Add("@Cd_ModeloECF", SqlDbType.Int, 10, "Cd_ModeloECF")

        With ModeloECFBO

            If Not .CdModeloECF = 0 Then
                vComando.Parameters("@Cd_ModeloECF").Value = .CdModeloECF
            Else
                vComando.Parameters("@Cd_ModeloECF").Value = Convert.DBNull
            End If

        End With

        Try
            If vComando.ExecuteScalar = 0 Then
                vResultado = True
            End If

            Return vResultado

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(vComando, ex), ex)
        Catch ex As Exception
            Throw ex

        End Try
    End Function

    ''' <summary>
    ''' Declares the three insert parameters with their types, sizes and source column names but no
    ''' values; _incluir sets the values before executing.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand

        Dim vSQL As String
        vSQL = ModeloECFDALSQL._consultarSQLInsert()

        Dim vComando As New SqlCommand(vSQL, conexao)
        With vComando

            .Parameters.Add("@Cd_ModeloECF", SqlDbType.Int, 10, "Cd_ModeloECF")
            .Parameters.Add("@Ds_ModeloECF", SqlDbType.VarChar, 20, "Ds_ModeloECF")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        End With

        Return vComando

    End Function

    ''' <summary>
    ''' Declares the same three parameters as the insert factory, so _alterar can fill them with the
    ''' same rules.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand

        Dim vSQL As String
        vSQL = ModeloECFDALSQL._consultarSQLUpdate()

        Dim vComando As New SqlCommand(vSQL, conexao)
        With vComando

            .Parameters.Add("@Cd_ModeloECF", SqlDbType.Int, 10, "Cd_ModeloECF")
            .Parameters.Add("@Ds_ModeloECF", SqlDbType.VarChar, 20, "Ds_ModeloECF")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        End With

        Return vComando

    End Function

    ''' <summary>
    ''' Declares only the key parameter; the code argument is not used here and the value is set by
    ''' _excluir.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Data.Common.DbConnection, ByRef CdModeloECF As Int32) As Data.Common.DbCommand

        Dim vSQL As String
        vSQL = ModeloECFDALSQL._consultarSQLDelete()

        Dim vComando As New SqlCommand(vSQL, conexao)
        With vComando

            .Parameters.Add("@Cd_ModeloECF", SqlDbType.Int, 10, "Cd_ModeloECF")

        End With

        Return vComando

    End Function

    ''' <summary>
    ''' Builds the per-record checksum update with one key parameter, which
    ''' _atualizarCheckSumDeRegistroPAF fills.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand

        Dim vSQL As String
        vSQL = ModeloECFDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        Dim vComando As New SqlCommand(vSQL, conexao)

        vComando.Parameters.Add("@Cd_ModeloECF", SqlDbType.Int, 10, "Cd_ModeloECF")

        Return vComando

    End Function

    ''' <summary>
    ''' Builds the table checksum update with no parameters, ready to run as it is.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand

        Dim vSQL As String
        vSQL = ModeloECFDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        Dim vComando As New SqlCommand(vSQL, conexao)

        Return vComando

    End Function

End Class
