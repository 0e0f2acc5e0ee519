' Reads and writes almoxarifado parameter rows on SQL Server, keyed by CdPessoaUsuaria, for
' callers of IParametroAlmoxarifadoDAL. Each operation takes its SQL text from
' ParametroAlmoxarifadoDALSQL and runs it on the SqlConnection held by the BancoDeDados it is
' given, binding values as Int parameters. Reads hand back an open reader or a scalar. Insert,
' update and delete get a command with all parameters declared from the CRUD region, then fill the
' values in from a ParametroAlmoxarifadoBO or a key. A SqlException is rethrown as
' ExecuteSqlException, with text built from the failing command.
Imports BriviLio.Valor.Comum.BancoDados
Imports BriviLio.Valor.Comum.Conversor
Imports FirebirdSql.Data.FirebirdClient
Imports System.Data.SqlClient

''' <summary>
''' Every member is Private, so it can be reached only through an IParametroAlmoxarifadoDAL
''' reference and never through a variable typed as this class.
''' </summary>
Public Class ParametroAlmoxarifadoDALSqlServer
    Implements IParametroAlmoxarifadoDAL

    ''' <summary>
    ''' Each filter argument goes both to the SQL builder and to the parameter list, so the text and
    ''' the parameters come from the same values. The caller owns the returned reader and must close
    ''' it before the connection can run another command.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdAlmoxarifadoCompraInsumo As Integer = 0, Optional ByVal CdAlmoxarifadoCompraRevenda As Integer = 0, Optional ByVal CdAlmoxarifadoEntradaProducao As Integer = 0, Optional ByVal CdAlmoxarifadoSaidaInsumoProducao As Integer = 0, Optional ByVal CdAlmoxarifadoVendaCfOuNfce As Integer = 0, Optional ByVal CdAlmoxarifadoVendaNfe As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal IcSincronizado As Integer = 0) As Common.DbDataReader Implements IParametroAlmoxarifadoDAL._consultar
        Dim strSQL As String = ParametroAlmoxarifadoDALSQL._consultarSQLSelect(CdAlmoxarifadoCompraInsumo, CdAlmoxarifadoCompraRevenda, CdAlmoxarifadoEntradaProducao, CdAlmoxarifadoSaidaInsumoProducao, CdAlmoxarifadoVendaCfOuNfce, CdAlmoxarifadoVendaNfe, CdPessoaUsuaria, IcSincronizado)
        ' CType to SqlConnection throws InvalidCastException when the BancoDeDados holds any other
        ' kind of connection, so this class works only with a SQL Server connection.
        Dim cmdSelect As New SqlClient.SqlCommand(strSQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        ' Zero is the default of every optional argument and adds no parameter, so 0 cannot be
        ' sent as a real filter value. For example, CdAlmoxarifadoCompraInsumo = 5 adds
        ' @CdAlmoxarifadoCompraInsumo = 5, while 0 leaves it out.
        If CdAlmoxarifadoCompraInsumo <> 0 Then
            With cmdSelect
                .Parameters.Add("@CdAlmoxarifadoCompraInsumo", SqlDbType.Int)
                .Parameters("@CdAlmoxarifadoCompraInsumo").Value = CdAlmoxarifadoCompraInsumo
            End With
        End If
        If CdAlmoxarifadoCompraRevenda <> 0 Then
            With cmdSelect
                .Parameters.Add("@CdAlmoxarifadoCompraRevenda", SqlDbType.Int)
                .Parameters("@CdAlmoxarifadoCompraRevenda").Value = CdAlmoxarifadoCompraRevenda
            End With
        End If
        If CdAlmoxarifadoEntradaProducao <> 0 Then
            With cmdSelect
                .Parameters.Add("@CdAlmoxarifadoEntradaProducao", SqlDbType.Int)
                .Parameters("@CdAlmoxarifadoEntradaProducao").Value = CdAlmoxarifadoEntradaProducao
            End With
        End If
        If CdAlmoxarifadoSaidaInsumoProducao <> 0 Then
            With cmdSelect
                .Parameters.Add("@CdAlmoxarifadoSaidaInsumoProducao", SqlDbType.Int)
                .Parameters("@CdAlmoxarifadoSaidaInsumoProducao").Value = CdAlmoxarifadoSaidaInsumoProducao
            End With
        End If
        If CdAlmoxarifadoVendaCfOuNfce <> 0 Then
            With cmdSelect
                .Parameters.Add("@CdAlmoxarifadoVendaCfOuNfce", SqlDbType.Int)
                .Parameters("@CdAlmoxarifadoVendaCfOuNfce").Value = CdAlmoxarifadoVendaCfOuNfce
            End With
        End If
        If CdAlmoxarifadoVendaNfe <> 0 Then
            With cmdSelect
                .Parameters.Add("@CdAlmoxarifadoVendaNfe", SqlDbType.Int)
                .Parameters("@CdAlmoxarifadoVendaNfe").Value = CdAlmoxarifadoVendaNfe
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With cmdSelect
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' IcSincronizado follows the same rule: a flag of 0 is treated as "not given" and is never
        ' bound.
        If IcSincronizado <> 0 Then
            With cmdSelect
                .Parameters.Add("@IcSincronizado", SqlDbType.Int)
                .Parameters("@IcSincronizado").Value = IcSincronizado
            End With
        End If

        Try
            ' ExecuteReader needs the connection to be open already; nothing here opens or closes
            ' it.
            Return cmdSelect.ExecuteReader()
        Catch exSql As SqlClient.SqlException
            ' Only SQL Server errors are wrapped. The message is built from both the command and
            ' the exception, and exSql is kept as the inner exception.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSelect, exSql), exSql)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns a reader over the row or rows for one user. As in _consultar, a CdPessoaUsuaria of 0
    ''' binds no parameter, and the reader must be closed by the caller.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Common.DbDataReader Implements IParametroAlmoxarifadoDAL._obter
        Dim strSQL As String = ParametroAlmoxarifadoDALSQL._obterSQLSelect(CdPessoaUsuaria)
        Dim cmdSelect As New SqlClient.SqlCommand(strSQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With cmdSelect
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Return cmdSelect.ExecuteReader()
        Catch exSql As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSelect, exSql), exSql)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The insert command comes with all eight parameters already declared, so every one gets a
    ''' value below: either the BO value or DBNull.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ParametroAlmoxarifadoBO As ParametroAlmoxarifadoBO) Implements IParametroAlmoxarifadoDAL._incluir
        Dim cmdInsert As Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With ParametroAlmoxarifadoBO
            ' A property that holds DBNull is written as SQL NULL. Any other value is passed
            ' through as it is.
            If Not IsDBNull(.CdAlmoxarifadoCompraInsumo) Then cmdInsert.Parameters("@Cd_AlmoxarifadoCompraInsumo").Value = .CdAlmoxarifadoCompraInsumo Else cmdInsert.Parameters("@Cd_AlmoxarifadoCompraInsumo").Value = Convert.DBNull
            If Not IsDBNull(.CdAlmoxarifadoCompraRevenda) Then cmdInsert.Parameters("@Cd_AlmoxarifadoCompraRevenda").Value = .CdAlmoxarifadoCompraRevenda Else cmdInsert.Parameters("@Cd_AlmoxarifadoCompraRevenda").Value = Convert.DBNull
            If Not IsDBNull(.CdAlmoxarifadoEntradaProducao) Then cmdInsert.Parameters("@Cd_AlmoxarifadoEntradaProducao").Value = .CdAlmoxarifadoEntradaProducao Else cmdInsert.Parameters("@Cd_AlmoxarifadoEntradaProducao").Value = Convert.DBNull
            If Not IsDBNull(.CdAlmoxarifadoSaidaInsumoProducao) Then cmdInsert.Parameters("@Cd_AlmoxarifadoSaidaInsumoProducao").Value = .CdAlmoxarifadoSaidaInsumoProducao Else cmdInsert.Parameters("@Cd_AlmoxarifadoSaidaInsumoProducao").Value = Convert.DBNull
            If Not IsDBNull(.CdAlmoxarifadoVendaCfOuNfce) Then cmdInsert.Parameters("@Cd_AlmoxarifadoVendaCfOuNfce").Value = .CdAlmoxarifadoVendaCfOuNfce Else cmdInsert.Parameters("@Cd_AlmoxarifadoVendaCfOuNfce").Value = Convert.DBNull
            If Not IsDBNull(.CdAlmoxarifadoVendaNfe) Then cmdInsert.Parameters("@Cd_AlmoxarifadoVendaNfe").Value = .CdAlmoxarifadoVendaNfe Else cmdInsert.Parameters("@Cd_AlmoxarifadoVendaNfe").Value = Convert.DBNull
            ' Unlike the other columns, CdPessoaUsuaria is tested against 0 rather than DBNull. A
            ' zero user code is therefore written as NULL, for example CdPessoaUsuaria = 0 gives
            ' @Cd_PessoaUsuaria = NULL.
            If .CdPessoaUsuaria <> 0 Then cmdInsert.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else cmdInsert.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            If Not IsDBNull(.IcSincronizado) Then cmdInsert.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else cmdInsert.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
        End With

        Try
            cmdInsert.ExecuteNonQuery()
        Catch exSql As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdInsert, exSql), exSql)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Fills the same eight parameters the same way as _incluir, including the rule that turns a
    ''' zero CdPessoaUsuaria into NULL. The rows that change depend on the update text from
    ''' ParametroAlmoxarifadoDALSQL.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ParametroAlmoxarifadoBO As ParametroAlmoxarifadoBO) Implements IParametroAlmoxarifadoDAL._alterar
        Dim cmdUpdate As Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With ParametroAlmoxarifadoBO
            If Not IsDBNull(.CdAlmoxarifadoCompraInsumo) Then cmdUpdate.Parameters("@Cd_AlmoxarifadoCompraInsumo").Value = .CdAlmoxarifadoCompraInsumo Else cmdUpdate.Parameters("@Cd_AlmoxarifadoCompraInsumo").Value = Convert.DBNull
            If Not IsDBNull(.CdAlmoxarifadoCompraRevenda) Then cmdUpdate.Parameters("@Cd_AlmoxarifadoCompraRevenda").Value = .CdAlmoxarifadoCompraRevenda Else cmdUpdate.Parameters("@Cd_AlmoxarifadoCompraRevenda").Value = Convert.DBNull
            If Not IsDBNull(.CdAlmoxarifadoEntradaProducao) Then cmdUpdate.Parameters("@Cd_AlmoxarifadoEntradaProducao").Value = .CdAlmoxarifadoEntradaProducao Else cmdUpdate.Parameters("@Cd_AlmoxarifadoEntradaProducao").Value = Convert.DBNull
            If Not IsDBNull(.CdAlmoxarifadoSaidaInsumoProducao) Then cmdUpdate.Parameters("@Cd_AlmoxarifadoSaidaInsumoProducao").Value = .CdAlmoxarifadoSaidaInsumoProducao Else cmdUpdate.Parameters("@Cd_AlmoxarifadoSaidaInsumoProducao").Value = Convert.DBNull
            If Not IsDBNull(.CdAlmoxarifadoVendaCfOuNfce) Then cmdUpdate.Parameters("@Cd_AlmoxarifadoVendaCfOuNfce").Value = .CdAlmoxarifadoVendaCfOuNfce Else cmdUpdate.Parameters("@Cd_AlmoxarifadoVendaCfOuNfce").Value = Convert.DBNull
            If Not IsDBNull(.CdAlmoxarifadoVendaNfe) Then cmdUpdate.Parameters("@Cd_AlmoxarifadoVendaNfe").Value = .CdAlmoxarifadoVendaNfe Else cmdUpdate.Parameters("@Cd_AlmoxarifadoVendaNfe").Value = Convert.DBNull
            If .CdPessoaUsuaria <> 0 Then cmdUpdate.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else cmdUpdate.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            If Not IsDBNull(.IcSincronizado) Then cmdUpdate.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else cmdUpdate.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
        End With

        Try
            cmdUpdate.ExecuteNonQuery()
        Catch exSql As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdUpdate, exSql), exSql)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) Implements IParametroAlmoxarifadoDAL._excluir
        ' The factory only declares @Cd_PessoaUsuaria; the key passed to it is not used there, and
        ' the value is set on the next line.
        Dim cmdDelete As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria)

        ' Unlike the reads, there is no zero check here, so a CdPessoaUsuaria of 0 is sent as the
        ' value 0 rather than left out.
        cmdDelete.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        Try
            cmdDelete.ExecuteNonQuery()
        Catch exSql As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdDelete, exSql), exSql)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the existence query returns a non-empty first value for the user. A key of 0
    ''' binds no parameter, the same as in the other reads.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IParametroAlmoxarifadoDAL._existe
        Dim strSQL As String = ParametroAlmoxarifadoDALSQL._existeSQLSelect(CdPessoaUsuaria)
        Dim cmdSelect As New SqlClient.SqlCommand(strSQL, CType(BDados.Conexao, SqlClient.SqlConnection))
        Dim strRetorno As String

        If CdPessoaUsuaria <> 0 Then
            With cmdSelect
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' When the query returns no row, ExecuteScalar gives Nothing and CStr turns it into an
            ' empty string. That yields False, while a value such as 1 becomes "1" and yields
            ' True.
            strRetorno = CStr(cmdSelect.ExecuteScalar())
            If strRetorno <> String.Empty Then Return True
            Return False
        Catch exSql As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSelect, exSql), exSql)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs a parameterless scalar query and converts its first value to Integer. When there is no
    ''' row, CInt(Nothing) gives 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IParametroAlmoxarifadoDAL._consultarIdentificador
        Dim strSQL As String = ParametroAlmoxarifadoDALSQL._consultarSQLSelectIdentificador()
        Dim cmdSelect As New SqlClient.SqlCommand(strSQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        Try
            ' A non-numeric or out-of-range scalar makes CInt throw. That error is not a
            ' SqlException, so it goes to the general handler.
            Return CInt(cmdSelect.ExecuteScalar())
        Catch exSql As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSelect, exSql), exSql)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the first value of the checksum query as an Integer, with 0 when that value is
    ''' DBNull. With no row at all, ExecuteScalar gives Nothing, which also converts to 0.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Integer Implements IParametroAlmoxarifadoDAL._obterNoCheckSum
        Dim strSQL As String = ParametroAlmoxarifadoDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria)
        Dim cmdSelect As New SqlClient.SqlCommand(strSQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With cmdSelect
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' The query runs twice: once to test for DBNull and again to get the value. Each call
            ' is a separate round trip on the same connection.
            If IsDBNull(cmdSelect.ExecuteScalar()) Then Return 0
            Return CInt(cmdSelect.ExecuteScalar())
        Catch exSql As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSelect, exSql), exSql)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#Region "CRUD"

    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim strSQLComandoInicial As String = ParametroAlmoxarifadoDALSQL._consultarSQLInsert
        Dim cmdInsert As New SqlClient.SqlCommand(strSQLComandoInicial, CType(conexao, SqlClient.SqlConnection))

        cmdInsert.Parameters.Add("@Cd_AlmoxarifadoCompraInsumo", SqlDbType.Int, 10, "Cd_AlmoxarifadoCompraInsumo")
        cmdInsert.Parameters.Add("@Cd_AlmoxarifadoCompraRevenda", SqlDbType.Int, 10, "Cd_AlmoxarifadoCompraRevenda")
        cmdInsert.Parameters.Add("@Cd_AlmoxarifadoEntradaProducao", SqlDbType.Int, 10, "Cd_AlmoxarifadoEntradaProducao")
        cmdInsert.Parameters.Add("@Cd_AlmoxarifadoSaidaInsumoProducao", SqlDbType.Int, 10, "Cd_AlmoxarifadoSaidaInsumoProducao")
        cmdInsert.Parameters.Add("@Cd_AlmoxarifadoVendaCfOuNfce", SqlDbType.Int, 10, "Cd_AlmoxarifadoVendaCfOuNfce")
        cmdInsert.Parameters.Add("@Cd_AlmoxarifadoVendaNfe", SqlDbType.Int, 10, "Cd_AlmoxarifadoVendaNfe")
        cmdInsert.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmdInsert.Parameters.Add("@Ic_Sincronizado", SqlDbType.Int, 10, "Ic_Sincronizado")

        Return cmdInsert
    End Function

    ''' <summary>
    ''' Builds the update command with the same eight parameter declarations as the insert. Any
    ''' change to the update SQL's parameter names must be made here too.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim strSQLComandoInicial As String = ParametroAlmoxarifadoDALSQL._consultarSQLUpdate
        Dim cmdUpdate As New SqlClient.SqlCommand(strSQLComandoInicial, CType(conexao, SqlClient.SqlConnection))

        cmdUpdate.Parameters.Add("@Cd_AlmoxarifadoCompraInsumo", SqlDbType.Int, 10, "Cd_AlmoxarifadoCompraInsumo")
        cmdUpdate.Parameters.Add("@Cd_AlmoxarifadoCompraRevenda", SqlDbType.Int, 10, "Cd_AlmoxarifadoCompraRevenda")
        cmdUpdate.Parameters.Add("@Cd_AlmoxarifadoEntradaProducao", SqlDbType.Int, 10, "Cd_AlmoxarifadoEntradaProducao")
        cmdUpdate.Parameters.Add("@Cd_AlmoxarifadoSaidaInsumoProducao", SqlDbType.Int, 10, "Cd_AlmoxarifadoSaidaInsumoProducao")
        cmdUpdate.Parameters.Add("@Cd_AlmoxarifadoVendaCfOuNfce", SqlDbType.Int, 10, "Cd_AlmoxarifadoVendaCfOuNfce")
        cmdUpdate.Parameters.Add("@Cd_AlmoxarifadoVendaNfe", SqlDbType.Int, 10, "Cd_AlmoxarifadoVendaNfe")
        cmdUpdate.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmdUpdate.Parameters.Add("@Ic_Sincronizado", SqlDbType.Int, 10, "Ic_Sincronizado")

        Return cmdUpdate
    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdPessoaUsuaria As Integer) As Common.DbCommand
        Dim strSQL As String = ParametroAlmoxarifadoDALSQL._consultarSQLDelete
        Dim cmmDeleteParametroAlmoxarifado As New SqlClient.SqlCommand(strSQL, CType(conexao, SqlClient.SqlConnection))

        cmmDeleteParametroAlmoxarifado.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        Return cmmDeleteParametroAlmoxarifado
    End Function

#End Region

End Class
