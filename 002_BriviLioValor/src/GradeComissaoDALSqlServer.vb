' Reads and writes commission-grid rows on SQL Server under the IGradeComissaoDAL contract, keyed
' by four integer codes. Each operation takes its SQL text from GradeComissaoDALSQL and binds it
' to the connection held by BancoDeDados. It then fills parameters from the codes or from a
' GradeComissaoBO and executes the command as a reader, a scalar or a non-query. Insert, update,
' delete and the per-record checksum update get commands from private factories that declare every
' parameter up front, while the lookups add a parameter only for each nonzero code. The caller
' must supply an open SqlConnection. Every SqlException is rewrapped as ExecuteSqlException.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.Common
Imports System.Data


''' <summary>
''' The interface members are Private, so callers reach them only through an IGradeComissaoDAL
''' reference. The underscore-prefixed factories at the end are used only inside this class.
''' </summary>
Public Class GradeComissaoDALSqlServer : Implements IGradeComissaoDAL

    ''' <summary>
    ''' Returns an open reader over the rows matching whichever filters were given. A code of 0 or
    ''' an empty name leaves that filter's parameter off the command. The caller owns the reader and
    ''' must close it before running another command on the same connection, unless that connection
    ''' allows multiple active result sets.
    ''' </summary>
    Private Function IGradeComissaoDAL_consultar(ByRef BDados As BancoDeDados, Optional ByVal CdFuncao As Integer = 0, Optional ByVal CdGrupoCliente As Integer = 0, Optional ByVal CdGrupoProduto As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NmGrupoCliente As String = "", Optional ByVal NmGrupoProduto As String = "") As DbDataReader Implements IGradeComissaoDAL._consultar
        ' The builder gets the same arguments that drive the parameter checks below, so the text
        ' it returns must reference only the placeholders that get added. A placeholder with no
        ' parameter makes SQL Server reject the command.
        Dim strSQL As String = GradeComissaoDALSQL._consultarSQLSelect(CdFuncao, CdGrupoCliente, CdGrupoProduto, CdPessoaUsuaria, NmGrupoCliente, NmGrupoProduto)

        ' CType throws InvalidCastException if the connection held by BancoDeDados is not a
        ' SqlConnection.
        Dim sqlComando As New SqlClient.SqlCommand(strSQL, CType(BDados.Conexao, SqlConnection))

        ' Example: CdFuncao=5 with CdGrupoCliente=0 adds only @CdFuncao=5, so @CdGrupoCliente does
        ' not exist on the command.
        If CdFuncao <> 0 Then
            With sqlComando
                .Parameters.Add("@CdFuncao", SqlDbType.Int)
                .Parameters("@CdFuncao").Value = CdFuncao
            End With
        End If
        If CdGrupoCliente <> 0 Then
            With sqlComando
                .Parameters.Add("@CdGrupoCliente", SqlDbType.Int)
                .Parameters("@CdGrupoCliente").Value = CdGrupoCliente
            End With
        End If
        If CdGrupoProduto <> 0 Then
            With sqlComando
                .Parameters.Add("@CdGrupoProduto", SqlDbType.Int)
                .Parameters("@CdGrupoProduto").Value = CdGrupoProduto
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With sqlComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' VB's <> treats a Nothing string as equal to String.Empty, so a Nothing name skips the
        ' filter just as "" does.
        If NmGrupoCliente <> String.Empty Then
            With sqlComando
                .Parameters.Add("@NmGrupoCliente", SqlDbType.VarChar)
                .Parameters("@NmGrupoCliente").Value = NmGrupoCliente
            End With
        End If

        If NmGrupoProduto <> String.Empty Then
            With sqlComando
                .Parameters.Add("@NmGrupoProduto", SqlDbType.VarChar)
                .Parameters("@NmGrupoProduto").Value = NmGrupoProduto
            End With
        End If


        ' A SqlException is rewrapped with a message that MergeSqlEParametro builds from the
        ' command and the error, and the original is kept as the inner exception. Any other
        ' exception is rethrown.
        Try
            Return CType(sqlComando.ExecuteReader(), DbDataReader)
        Catch exc As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlComando, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try

    End Function

    ''' <summary>
    ''' Uses the same parameter scheme as consultar but filters only by the four codes. It returns
    ''' an open reader that the caller must close.
    ''' </summary>
    Private Function IGradeComissaoDAL_obter(ByRef BDados As BancoDeDados, ByRef CdFuncao As Integer, ByRef CdGrupoCliente As Integer, ByRef CdGrupoProduto As Integer, ByRef CdPessoaUsuaria As Integer) As DbDataReader Implements IGradeComissaoDAL._obter

        Dim strSQL As String = GradeComissaoDALSQL._obterSQLSelect(CdFuncao, CdGrupoCliente, CdGrupoProduto, CdPessoaUsuaria)

        Dim sqlComando As New SqlClient.SqlCommand(strSQL, CType(BDados.Conexao, SqlConnection))

        ' A code of 0 counts as absent, so no parameter is added for it and the SQL built from the
        ' same codes must not reference it.
        If CdFuncao <> 0 Then
            With sqlComando
                .Parameters.Add("@CdFuncao", SqlDbType.Int)
                .Parameters("@CdFuncao").Value = CdFuncao
            End With
        End If
        If CdGrupoCliente <> 0 Then
            With sqlComando
                .Parameters.Add("@CdGrupoCliente", SqlDbType.Int)
                .Parameters("@CdGrupoCliente").Value = CdGrupoCliente
            End With
        End If
        If CdGrupoProduto <> 0 Then
            With sqlComando
                .Parameters.Add("@CdGrupoProduto", SqlDbType.Int)
                .Parameters("@CdGrupoProduto").Value = CdGrupoProduto
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With sqlComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Return CType(sqlComando.ExecuteReader(), DbDataReader)
        Catch exc As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlComando, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try

    End Function
    ''' <summary>
    ''' Inserts one row from the BO using the parameters declared by _consultarComandoIncluir.
    ''' Values are assigned by parameter name, so each name here must match one declared there, or
    ''' the indexer throws.
    ''' </summary>
    Private Sub IGradeComissaoDAL_incluir(ByRef BDados As BancoDeDados, ByRef GradeComissaoBO As GradeComissaoBO) Implements IGradeComissaoDAL._incluir
        Dim sqlComando As DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With GradeComissaoBO
            ' Zero codes are stored as NULL rather than 0. Example: CdFuncao=3 with
            ' CdGrupoCliente=0 sends @Cd_Funcao=3 and @Cd_GrupoCliente=DBNull.
            If .CdFuncao <> 0 Then
                sqlComando.Parameters("@Cd_Funcao").Value = .CdFuncao
            Else
                sqlComando.Parameters("@Cd_Funcao").Value = Convert.DBNull
            End If
            If .CdGrupoCliente <> 0 Then
                sqlComando.Parameters("@Cd_GrupoCliente").Value = .CdGrupoCliente
            Else
                sqlComando.Parameters("@Cd_GrupoCliente").Value = Convert.DBNull
            End If
            If .CdGrupoProduto <> 0 Then
                sqlComando.Parameters("@Cd_GrupoProduto").Value = .CdGrupoProduto
            Else
                sqlComando.Parameters("@Cd_GrupoProduto").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                sqlComando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                sqlComando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' The flag and the rate are tested for DBNull instead of zero. A rate of 0 or a False
            ' flag is therefore written as is, and only a DBNull value becomes NULL.
            If Not IsDBNull(.IcSincronizado) Then
                sqlComando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                sqlComando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.TxComissao) Then
                sqlComando.Parameters("@Tx_Comissao").Value = .TxComissao
            Else
                sqlComando.Parameters("@Tx_Comissao").Value = Convert.DBNull
            End If

        End With

        ' The row count returned by ExecuteNonQuery is discarded, so an insert that affects no
        ' rows raises no error here.
        Try
            sqlComando.ExecuteNonQuery()
        Catch exc As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlComando, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Sub

    ''' <summary>
    ''' Works like incluir: it uses the same six parameters, maps zero codes to NULL and maps DBNull
    ''' flag or rate to NULL. Which columns act as the key is decided by the SQL from
    ''' _consultarSQLUpdate.
    ''' </summary>
    Private Sub IGradeComissaoDAL_alterar(ByRef BDados As BancoDeDados, ByRef GradeComissaoBO As GradeComissaoBO) Implements IGradeComissaoDAL._alterar
        Dim sqlComando As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With GradeComissaoBO
            If .CdFuncao <> 0 Then
                sqlComando.Parameters("@Cd_Funcao").Value = .CdFuncao
            Else
                sqlComando.Parameters("@Cd_Funcao").Value = Convert.DBNull
            End If
            If .CdGrupoCliente <> 0 Then
                sqlComando.Parameters("@Cd_GrupoCliente").Value = .CdGrupoCliente
            Else
                sqlComando.Parameters("@Cd_GrupoCliente").Value = Convert.DBNull
            End If
            If .CdGrupoProduto <> 0 Then
                sqlComando.Parameters("@Cd_GrupoProduto").Value = .CdGrupoProduto
            Else
                sqlComando.Parameters("@Cd_GrupoProduto").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                sqlComando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                sqlComando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                sqlComando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                sqlComando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.TxComissao) Then
                sqlComando.Parameters("@Tx_Comissao").Value = .TxComissao
            Else
                sqlComando.Parameters("@Tx_Comissao").Value = Convert.DBNull
            End If

        End With

        Try
            ' The affected-row count is ignored here too, so an update that matches no row
            ' completes silently.
            sqlComando.ExecuteNonQuery()
        Catch exc As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlComando, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by the four codes. Unlike insert and update, the codes are bound as given, so a 0 is
    ''' sent as the integer 0 and not as NULL.
    ''' </summary>
    Private Sub IGradeComissaoDAL_excluir(ByRef BDados As BancoDeDados, ByRef CdFuncao As Integer, ByRef CdGrupoCliente As Integer, ByRef CdGrupoProduto As Integer, ByRef CdPessoaUsuaria As Integer) Implements IGradeComissaoDAL._excluir
        ' The factory returns the four parameters declared but without values, and they are filled
        ' just below.
        Dim sqlComando As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdFuncao, CdGrupoCliente, CdGrupoProduto, CdPessoaUsuaria)
        With sqlComando
            .Parameters("@Cd_Funcao").Value = CdFuncao
            .Parameters("@Cd_GrupoCliente").Value = CdGrupoCliente
            .Parameters("@Cd_GrupoProduto").Value = CdGrupoProduto
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        End With
        Try
            sqlComando.ExecuteNonQuery()
        Catch exc As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlComando, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the lookup returns a non-empty first column. With no rows ExecuteScalar
    ''' yields Nothing, which converts to a Nothing string, and VB's &lt;&gt; treats that as equal
    ''' to String.Empty, so no rows gives False.
    ''' </summary>
    Private Function IGradeComissaoDAL_existe(ByRef BDados As BancoDeDados, ByRef CdFuncao As Integer, ByRef CdGrupoCliente As Integer, ByRef CdGrupoProduto As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IGradeComissaoDAL._existe
        Dim strSQL As String = GradeComissaoDALSQL._existeSQLSelect(CdFuncao, CdGrupoCliente, CdGrupoProduto, CdPessoaUsuaria)
        Dim sqlComando As New SqlClient.SqlCommand(strSQL, CType(BDados.Conexao, SqlConnection))
        Dim r As String

        ' These are the same conditional parameters as in consultar, with zero codes left off the
        ' command.
        If CdFuncao <> 0 Then
            With sqlComando
                .Parameters.Add("@CdFuncao", SqlDbType.Int)
                .Parameters("@CdFuncao").Value = CdFuncao
            End With
        End If
        If CdGrupoCliente <> 0 Then
            With sqlComando
                .Parameters.Add("@CdGrupoCliente", SqlDbType.Int)
                .Parameters("@CdGrupoCliente").Value = CdGrupoCliente
            End With
        End If
        If CdGrupoProduto <> 0 Then
            With sqlComando
                .Parameters.Add("@CdGrupoProduto", SqlDbType.Int)
                .Parameters("@CdGrupoProduto").Value = CdGrupoProduto
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With sqlComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' The scalar is converted to String, so any non-empty text in the first column of the
            ' first row counts as existing.
            r = CType(sqlComando.ExecuteScalar(), String)
            If r <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch exc As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlComando, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Function

    ''' <summary>
    ''' Returns the single value of the identifier query as an Integer. With no rows ExecuteScalar
    ''' returns Nothing, and CType turns that into 0.
    ''' </summary>
    Private Function IGradeComissaoDAL_consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IGradeComissaoDAL._consultarIdentificador
        Dim strSQL As String = GradeComissaoDALSQL._consultarSQLSelectIdentificador()

        Dim sqlComando As New SqlClient.SqlCommand(strSQL, CType(BDados.Conexao, SqlConnection))
        Try
            Return CType(sqlComando.ExecuteScalar(), Integer)
        Catch exc As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlComando, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try

    End Function

    ''' <summary>
    ''' Returns the checksum number for the record selected by the nonzero codes, or 0 when the
    ''' query yields DBNull.
    ''' </summary>
    Private Function IGradeComissaoDAL_obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdFuncao As Integer, ByRef CdGrupoCliente As Integer, ByRef CdGrupoProduto As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements IGradeComissaoDAL._obterNoCheckSum
        Dim strSQL As String = GradeComissaoDALSQL._obterNoCheckSumSQLSelect(CdFuncao, CdGrupoCliente, CdGrupoProduto, CdPessoaUsuaria)

        Dim sqlComando As New SqlClient.SqlCommand(strSQL, CType(BDados.Conexao, SqlConnection))

        If CdFuncao <> 0 Then
            With sqlComando
                .Parameters.Add("@CdFuncao", SqlDbType.Int)
                .Parameters("@CdFuncao").Value = CdFuncao
            End With
        End If
        If CdGrupoCliente <> 0 Then
            With sqlComando
                .Parameters.Add("@CdGrupoCliente", SqlDbType.Int)
                .Parameters("@CdGrupoCliente").Value = CdGrupoCliente
            End With
        End If
        If CdGrupoProduto <> 0 Then
            With sqlComando
                .Parameters.Add("@CdGrupoProduto", SqlDbType.Int)
                .Parameters("@CdGrupoProduto").Value = CdGrupoProduto
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With sqlComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' The query runs once for the DBNull test and again to fetch the value it converts.
            ' With no rows ExecuteScalar returns Nothing, IsDBNull is False, and CType of Nothing
            ' gives 0, so a missing record also yields 0.
            If IsDBNull(sqlComando.ExecuteScalar()) Then
                Return 0
            Else
                Return CType(sqlComando.ExecuteScalar(), Integer)
            End If
        Catch exc As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlComando, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try

    End Function

    ''' <summary>
    ''' Runs the per-record checksum update for the record named by the BO's four codes. Only the
    ''' codes are bound, and zero codes become NULL as in incluir.
    ''' </summary>
    Private Sub IGradeComissaoDAL_atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef GradeComissaoBO As GradeComissaoBO) Implements IGradeComissaoDAL._atualizarCheckSumDeRegistroPAF
        Dim sqlComando As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With GradeComissaoBO
            If .CdFuncao <> 0 Then
                sqlComando.Parameters("@Cd_Funcao").Value = .CdFuncao
            Else
                sqlComando.Parameters("@Cd_Funcao").Value = Convert.DBNull
            End If
            If .CdGrupoCliente <> 0 Then
                sqlComando.Parameters("@Cd_GrupoCliente").Value = .CdGrupoCliente
            Else
                sqlComando.Parameters("@Cd_GrupoCliente").Value = Convert.DBNull
            End If
            If .CdGrupoProduto <> 0 Then
                sqlComando.Parameters("@Cd_GrupoProduto").Value = .CdGrupoProduto
            Else
                sqlComando.Parameters("@Cd_GrupoProduto").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                sqlComando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                sqlComando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
        End With

        Try
            sqlComando.ExecuteNonQuery()
        Catch exc As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlComando, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Sub


    ''' <summary>
    ''' Runs the table-level checksum update. The command carries no parameters, so nothing
    ''' restricts it to particular rows from this side.
    ''' </summary>
    Private Sub IGradeComissaoDAL_atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IGradeComissaoDAL._atualizarCheckSumDeTabelaPAF
        Dim sqlComando As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            sqlComando.ExecuteNonQuery()
        Catch exc As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlComando, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the validation query's scalar compares equal to 0. Because r starts
    ''' False, any other value returns False.
    ''' </summary>
    Private Function IGradeComissaoDAL_validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IGradeComissaoDAL._validarCheckSumDeTabelaPAF
        Dim strSQL As String = GradeComissaoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        Dim sqlComando As New SqlClient.SqlCommand(strSQL, CType(BDados.Conexao, SqlConnection))
        Dim r As Boolean = False


        Try
            ' ExecuteScalar returns Object, so this comparison with 0 is late-bound, which
            ' compiles only with Option Strict off.
            If sqlComando.ExecuteScalar() = 0 Then r = True
            Return r
        Catch exc As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlComando, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try

    End Function

    ''' <summary>
    ''' Runs the same 0-means-valid test as the table version, but for one record. The four code
    ''' parameters are declared here directly rather than through a factory, and they are bound with
    ''' the zero-to-NULL rule.
    ''' </summary>
    Private Function IGradeComissaoDAL_validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef GradeComissaoBO As GradeComissaoBO) As Boolean Implements IGradeComissaoDAL._validarCheckSumDeRegistroPAF
        Dim strSQL As String = GradeComissaoDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        Dim sqlComando As New SqlClient.SqlCommand(strSQL, CType(BDados.Conexao, SqlConnection))
        ' r is left uninitialized, and a Boolean defaults to False, so any result other than 0
        ' returns False.
        Dim r As Boolean

        ' The fourth argument is a source column name, which matters only when a data adapter maps
        ' DataRow columns. Here the values are set explicitly below.
        sqlComando.Parameters.Add("@Cd_Funcao", SqlDbType.Int, 10, "Cd_Funcao")
        sqlComando.Parameters.Add("@Cd_GrupoCliente", SqlDbType.Int, 10, "Cd_GrupoCliente")
        sqlComando.Parameters.Add("@Cd_GrupoProduto", SqlDbType.Int, 10, "Cd_GrupoProduto")
        sqlComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        With GradeComissaoBO
            If .CdFuncao <> 0 Then
                sqlComando.Parameters("@Cd_Funcao").Value = .CdFuncao
            Else
                sqlComando.Parameters("@Cd_Funcao").Value = Convert.DBNull
            End If
            If .CdGrupoCliente <> 0 Then
                sqlComando.Parameters("@Cd_GrupoCliente").Value = .CdGrupoCliente
            Else
                sqlComando.Parameters("@Cd_GrupoCliente").Value = Convert.DBNull
            End If
            If .CdGrupoProduto <> 0 Then
                sqlComando.Parameters("@Cd_GrupoProduto").Value = .CdGrupoProduto
            Else
                sqlComando.Parameters("@Cd_GrupoProduto").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                sqlComando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                sqlComando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
        End With

        Try
            If sqlComando.ExecuteScalar() = 0 Then r = True
            Return r
        Catch exc As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlComando, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try

    End Function

    ''' <summary>
    ''' Builds the insert command with all six parameters declared but empty, so that incluir can
    ''' fill them by name. Ic_Sincronizado is declared as a bit and Tx_Comissao as a decimal.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim strSQL As String = GradeComissaoDALSQL._consultarSQLInsert()

        Dim sqlComando As New SqlClient.SqlCommand(strSQL, CType(conexao, SqlClient.SqlConnection))
        sqlComando.Parameters.Add("@Cd_Funcao", SqlDbType.Int, 10, "Cd_Funcao")
        sqlComando.Parameters.Add("@Cd_GrupoCliente", SqlDbType.Int, 10, "Cd_GrupoCliente")
        sqlComando.Parameters.Add("@Cd_GrupoProduto", SqlDbType.Int, 10, "Cd_GrupoProduto")
        sqlComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        sqlComando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        sqlComando.Parameters.Add("@Tx_Comissao", SqlDbType.Decimal, 15, "Tx_Comissao")

        Return sqlComando

    End Function

    ''' <summary>
    ''' Declares the same parameter set as the insert factory, so incluir and alterar fill their
    ''' commands identically and only the SQL text differs.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim strSQL As String = GradeComissaoDALSQL._consultarSQLUpdate()

        Dim sqlComando As New SqlClient.SqlCommand(strSQL, CType(conexao, SqlClient.SqlConnection))
        sqlComando.Parameters.Add("@Cd_Funcao", SqlDbType.Int, 10, "Cd_Funcao")
        sqlComando.Parameters.Add("@Cd_GrupoCliente", SqlDbType.Int, 10, "Cd_GrupoCliente")
        sqlComando.Parameters.Add("@Cd_GrupoProduto", SqlDbType.Int, 10, "Cd_GrupoProduto")
        sqlComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        sqlComando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        sqlComando.Parameters.Add("@Tx_Comissao", SqlDbType.Decimal, 15, "Tx_Comissao")

        Return sqlComando

    End Function

    ''' <summary>
    ''' Declares the four key parameters for the delete, and excluir assigns their values.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdFuncao As Integer, ByRef CdGrupoCliente As Integer, ByRef CdGrupoProduto As Integer, ByRef CdPessoaUsuaria As Integer) As DbCommand
        Dim strSQL As String = GradeComissaoDALSQL._consultarSQLDelete()

        Dim sqlComando As New SqlClient.SqlCommand(strSQL, CType(conexao, SqlClient.SqlConnection))
        sqlComando.Parameters.Add("@Cd_Funcao", SqlDbType.Int, 10, "Cd_Funcao")
        sqlComando.Parameters.Add("@Cd_GrupoCliente", SqlDbType.Int, 10, "Cd_GrupoCliente")
        sqlComando.Parameters.Add("@Cd_GrupoProduto", SqlDbType.Int, 10, "Cd_GrupoProduto")
        sqlComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        Return sqlComando

    End Function

    ''' <summary>
    ''' Declares only the four code parameters for the per-record checksum update, and
    ''' atualizarCheckSumDeRegistroPAF fills them.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim strSQL As String = GradeComissaoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        Dim sqlComando As New SqlClient.SqlCommand(strSQL, CType(conexao, SqlClient.SqlConnection))
        sqlComando.Parameters.Add("@Cd_Funcao", SqlDbType.Int, 10, "Cd_Funcao")
        sqlComando.Parameters.Add("@Cd_GrupoCliente", SqlDbType.Int, 10, "Cd_GrupoCliente")
        sqlComando.Parameters.Add("@Cd_GrupoProduto", SqlDbType.Int, 10, "Cd_GrupoProduto")
        sqlComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        Return sqlComando

    End Function

    ''' <summary>
    ''' Wraps the table checksum update SQL in a command with no parameters, which
    ''' atualizarCheckSumDeTabelaPAF executes as is.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim strSQL As String = GradeComissaoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        Dim sqlComando As New SqlClient.SqlCommand(strSQL, CType(conexao, SqlClient.SqlConnection))

        Return sqlComando

    End Function


End Class
