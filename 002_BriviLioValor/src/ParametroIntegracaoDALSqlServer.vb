' Reads and writes ParametroIntegracao records on SQL Server through IParametroIntegracaoDAL,
' keyed by CdPessoaUsuaria. Read methods take SQL text from ParametroIntegracaoDALSQL and bind the
' key as @CdPessoaUsuaria only when it is nonzero. Write methods get a command with declared
' parameters from the private _consultarComando* helpers, copy each ParametroIntegracaoBO field
' into it with DBNull for absent values, and run it. Every method works on the connection held by
' BancoDeDados and never opens it, so the caller owns its state, any transaction and any reader
' returned. A SqlException from any command is rethrown as ExecuteSqlException, whose message is
' merged from the command and the error.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

''' <summary>
''' Data Layer para a tabela ParametroIntegracao no SQL Server
''' </summary>
Public Class ParametroIntegracaoDALSqlServer
    Implements IParametroIntegracaoDAL
    ''' <summary>
    ''' Returns a reader over the rows selected by the text from _consultarSQLSelect. A
    ''' CdPessoaUsuaria of 0, which is the default, still goes to that builder but leaves the
    ''' command without parameters. BDados.Conexao must already be open and must be a SqlConnection,
    ''' or the cast below fails. The reader is not closed here. The caller reads it and must close
    ''' it before running another command on the same connection, because SqlClient allows one open
    ''' reader per connection unless multiple active result sets are enabled.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, _
             Optional ByVal CdPessoaUsuaria As Int32 = 0) _
         As Common.DbDataReader Implements IParametroIntegracaoDAL._consultar
        Dim lSQLSelect As String = Nothing
        Dim lComandoSQL As SqlCommand = Nothing
        Dim lRegistro As SqlDataReader = Nothing
        lSQLSelect = ParametroIntegracaoDALSQL._consultarSQLSelect(CdPessoaUsuaria)
        lComandoSQL = New SqlCommand(lSQLSelect, CType(BDados.Conexao, SqlClient.SqlConnection))
        ' On an Int32, Not x = Nothing compares with 0. A key of 25 binds @CdPessoaUsuaria = 25,
        ' while 0 binds no parameter at all.
        If Not CdPessoaUsuaria = Nothing Then
            lComandoSQL.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            lComandoSQL.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End If
        Try
            lRegistro = lComandoSQL.ExecuteReader()
            Return lRegistro
        Catch lExSQL As SqlClient.SqlException
            ' Wraps the SQL Server error in a message built from this command and the exception,
            ' and keeps the original as the inner exception. Other exceptions propagate to the
            ' caller.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(lComandoSQL, lExSQL), lExSQL)
        Catch lEx As Exception
            Throw lEx
        End Try
    End Function

    ''' <summary>
    ''' Follows the same flow as _consultar, but uses the text from _obterSQLSelect. The key is
    ''' taken ByRef and is only read. The returned reader stays open on BDados.Conexao for the
    ''' caller to close.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32) _
         As Common.DbDataReader Implements IParametroIntegracaoDAL._obter
        Dim lSQLSelect As String = Nothing
        Dim lComandoSQL As SqlCommand = Nothing
        Dim lRegistro As SqlDataReader = Nothing
        lSQLSelect = ParametroIntegracaoDALSQL._obterSQLSelect(CdPessoaUsuaria)
        lComandoSQL = New SqlCommand(lSQLSelect, CType(BDados.Conexao, SqlClient.SqlConnection))
        ' As in _consultar, a key of 0 leaves @CdPessoaUsuaria unbound, so the text from
        ' _obterSQLSelect decides what 0 selects.
        If Not CdPessoaUsuaria = Nothing Then
            lComandoSQL.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            lComandoSQL.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End If
        Try
            lRegistro = lComandoSQL.ExecuteReader()
            Return lRegistro
        Catch lExSQL As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(lComandoSQL, lExSQL), lExSQL)
        Catch lEx As Exception
            Throw lEx
        End Try
    End Function

    ''' <summary>
    ''' Inserts one row built from ParametroIntegracaoBO. The helper declares all eleven parameters,
    ''' this method fills each value, and ExecuteNonQuery runs the insert on BDados.Conexao. Every
    ''' declared parameter gets a value here, so a parameter added to the helper needs a matching
    ''' assignment below.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados _
             , ByRef ParametroIntegracaoBO As ParametroIntegracaoBO) Implements IParametroIntegracaoDAL._incluir
        Dim lConexao As Common.DbConnection = BDados.Conexao
        Dim lComandoSQL As Common.DbCommand = _consultarComandoIncluir(lConexao)
        ' The helper takes the connection ByRef. Writing lConexao back keeps BDados on whatever
        ' connection the command was built for, and the shown helper leaves that connection
        ' unchanged.
        BDados.Conexao = lConexao
        With lComandoSQL
            With ParametroIntegracaoBO
                ' Fields tested with IsDBNull are sent as they are unless they hold DBNull.Value.
                ' A 0 in them is sent as 0, not as database null.
                If Not IsDBNull(.CdCondPagVendaACredito) Then
                    lComandoSQL.Parameters("@Cd_CondPagVendaACredito").Value = .CdCondPagVendaACredito
                Else
                    lComandoSQL.Parameters("@Cd_CondPagVendaACredito").Value = Convert.DBNull
                End If
                ' This field is compared with Nothing instead. A value equal to its type's
                ' default, such as 0 for a number, becomes database null, so a key of 0 is stored
                ' as null rather than 0.
                If .CdPessoaUsuaria <> Nothing Then
                    lComandoSQL.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    lComandoSQL.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If
                If .CdTipoIntegracao <> Nothing Then
                    lComandoSQL.Parameters("@Cd_TipoIntegracao").Value = .CdTipoIntegracao
                Else
                    lComandoSQL.Parameters("@Cd_TipoIntegracao").Value = Convert.DBNull
                End If
                ' String fields become null only when they are Nothing, so an empty string is sent
                ' as an empty VarChar. The Size declared in the helper caps how many characters
                ' are sent, for example 400 for Ds_Conexao and 30 for Ds_Login.
                If Not .DsConexao Is Nothing Then
                    lComandoSQL.Parameters("@Ds_Conexao").Value = .DsConexao
                Else
                    lComandoSQL.Parameters("@Ds_Conexao").Value = Convert.DBNull
                End If
                If Not .DsDB Is Nothing Then
                    lComandoSQL.Parameters("@Ds_DB").Value = .DsDB
                Else
                    lComandoSQL.Parameters("@Ds_DB").Value = Convert.DBNull
                End If
                If Not .DsLogin Is Nothing Then
                    lComandoSQL.Parameters("@Ds_Login").Value = .DsLogin
                Else
                    lComandoSQL.Parameters("@Ds_Login").Value = Convert.DBNull
                End If
                If Not .DsSenha Is Nothing Then
                    lComandoSQL.Parameters("@Ds_Senha").Value = .DsSenha
                Else
                    lComandoSQL.Parameters("@Ds_Senha").Value = Convert.DBNull
                End If
                If Not .DsServidor Is Nothing Then
                    lComandoSQL.Parameters("@Ds_Servidor").Value = .DsServidor
                Else
                    lComandoSQL.Parameters("@Ds_Servidor").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcSincronizado) Then
                    lComandoSQL.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    lComandoSQL.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IdEmpresa) Then
                    lComandoSQL.Parameters("@Id_Empresa").Value = .IdEmpresa
                Else
                    lComandoSQL.Parameters("@Id_Empresa").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoPorta) Then
                    lComandoSQL.Parameters("@No_Porta").Value = .NoPorta
                Else
                    lComandoSQL.Parameters("@No_Porta").Value = Convert.DBNull
                End If
            End With
            Try
                ' The count of affected rows is discarded, so failures show up only as exceptions.
                .ExecuteNonQuery()
            Catch lExSQL As SqlClient.SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(lComandoSQL, lExSQL), lExSQL)
            Catch lEx As Exception
                Throw lEx
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Mirrors _incluir, but uses the command from _consultarComandoAtualizar. The same eleven
    ''' fields follow the same null rules. The count of affected rows is not checked, so updating a
    ''' key that has no row completes without an error.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados _
             , ByRef ParametroIntegracaoBO As ParametroIntegracaoBO) Implements IParametroIntegracaoDAL._alterar
        Dim lConexao As Common.DbConnection = BDados.Conexao
        Dim lComandoSQL As Common.DbCommand = _consultarComandoAtualizar(lConexao)
        BDados.Conexao = lConexao
        With lComandoSQL
            With ParametroIntegracaoBO
                If Not IsDBNull(.CdCondPagVendaACredito) Then
                    lComandoSQL.Parameters("@Cd_CondPagVendaACredito").Value = .CdCondPagVendaACredito
                Else
                    lComandoSQL.Parameters("@Cd_CondPagVendaACredito").Value = Convert.DBNull
                End If
                ' Here too, a CdPessoaUsuaria of 0 is sent as database null.
                If .CdPessoaUsuaria <> Nothing Then
                    lComandoSQL.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    lComandoSQL.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If
                If .CdTipoIntegracao <> Nothing Then
                    lComandoSQL.Parameters("@Cd_TipoIntegracao").Value = .CdTipoIntegracao
                Else
                    lComandoSQL.Parameters("@Cd_TipoIntegracao").Value = Convert.DBNull
                End If
                If Not .DsConexao Is Nothing Then
                    lComandoSQL.Parameters("@Ds_Conexao").Value = .DsConexao
                Else
                    lComandoSQL.Parameters("@Ds_Conexao").Value = Convert.DBNull
                End If
                If Not .DsDB Is Nothing Then
                    lComandoSQL.Parameters("@Ds_DB").Value = .DsDB
                Else
                    lComandoSQL.Parameters("@Ds_DB").Value = Convert.DBNull
                End If
                If Not .DsLogin Is Nothing Then
                    lComandoSQL.Parameters("@Ds_Login").Value = .DsLogin
                Else
                    lComandoSQL.Parameters("@Ds_Login").Value = Convert.DBNull
                End If
                If Not .DsSenha Is Nothing Then
                    lComandoSQL.Parameters("@Ds_Senha").Value = .DsSenha
                Else
                    lComandoSQL.Parameters("@Ds_Senha").Value = Convert.DBNull
                End If
                If Not .DsServidor Is Nothing Then
                    lComandoSQL.Parameters("@Ds_Servidor").Value = .DsServidor
                Else
                    lComandoSQL.Parameters("@Ds_Servidor").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcSincronizado) Then
                    lComandoSQL.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    lComandoSQL.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IdEmpresa) Then
                    lComandoSQL.Parameters("@Id_Empresa").Value = .IdEmpresa
                Else
                    lComandoSQL.Parameters("@Id_Empresa").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoPorta) Then
                    lComandoSQL.Parameters("@No_Porta").Value = .NoPorta
                Else
                    lComandoSQL.Parameters("@No_Porta").Value = Convert.DBNull
                End If
            End With
            Try
                .ExecuteNonQuery()
            Catch lExSQL As SqlClient.SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(lComandoSQL, lExSQL), lExSQL)
            Catch lEx As Exception
                Throw lEx
            End Try
        End With
    End Sub

    Private Sub _excluir(ByRef BDados As BancoDeDados _
             , ByRef CdPessoaUsuaria As Int32) Implements IParametroIntegracaoDAL._excluir
        Dim lConexao As Common.DbConnection = BDados.Conexao
        Dim lComandoSQL As Common.DbCommand = _consultarComandoExcluir(lConexao, CdPessoaUsuaria)
        BDados.Conexao = lConexao
        With lComandoSQL
            ' The helper only declares this parameter, and its value is assigned here before
            ' execution.
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            Try
                .ExecuteNonQuery()
            Catch lExSQL As SqlClient.SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(lComandoSQL, lExSQL), lExSQL)
            Catch lEx As Exception
                Throw lEx
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Returns True when the query from _existeSQLSelect produces a first value that converts to a
    ''' nonempty string. The key is bound under the same nonzero rule as the read methods.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados _
             , ByRef CdPessoaUsuaria As Integer) As Boolean Implements IParametroIntegracaoDAL._existe
        Dim lSQLSelect As String = Nothing
        Dim lComandoSQL As SqlCommand = Nothing
        Dim lRegistro As String = Nothing
        lSQLSelect = ParametroIntegracaoDALSQL._existeSQLSelect(CdPessoaUsuaria)
        lComandoSQL = New SqlCommand(lSQLSelect, CType(BDados.Conexao, SqlClient.SqlConnection))
        If Not CdPessoaUsuaria = Nothing Then
            lComandoSQL.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            lComandoSQL.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End If
        Try
            ' ExecuteScalar returns Nothing when there are no rows, and CStr(Nothing) is an empty
            ' string, so that case gives False. A scalar of 7 becomes "7" and gives True.
            lRegistro = CStr(lComandoSQL.ExecuteScalar())
            If Not lRegistro = String.Empty Then
                Return True
            End If
            Return False
        Catch lExSQL As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(lComandoSQL, lExSQL), lExSQL)
        Catch lEx As Exception
            Throw lEx
        End Try
    End Function

    ''' <summary>
    ''' Returns the first column of the first row from the _consultarSQLSelectIdentificador query as
    ''' an Integer, and binds no parameters. When the query returns no rows, CType turns Nothing
    ''' into 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IParametroIntegracaoDAL._consultarIdentificador
        Dim lSQLSelectIdentificador As String = Nothing
        Dim lComandoSQL As SqlCommand = Nothing
        lSQLSelectIdentificador = ParametroIntegracaoDALSQL._consultarSQLSelectIdentificador()
        lComandoSQL = New SqlCommand(lSQLSelectIdentificador, CType(BDados.Conexao, SqlClient.SqlConnection))
        Try
            Return CType(lComandoSQL.ExecuteScalar, Integer)
        Catch lExSQL As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(lComandoSQL, lExSQL), lExSQL)
        Catch lEx As Exception
            Throw lEx
        End Try
    End Function

    ''' <summary>
    ''' Reads one integer for the key from the text built by _obterNoCheckSumSQLSelect, and binds
    ''' the key only when it is nonzero. A DBNull result returns Nothing, which is 0 for an Integer,
    ''' so a null result and a result of 0 look the same to callers.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32) As Integer Implements IParametroIntegracaoDAL._obterNoCheckSum
        Dim lSQLSelect As String = Nothing
        Dim lComandoSQL As SqlCommand = Nothing
        lSQLSelect = ParametroIntegracaoDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria)
        lComandoSQL = New SqlCommand(lSQLSelect, CType(BDados.Conexao, SqlClient.SqlConnection))
        If Not CdPessoaUsuaria = Nothing Then
            lComandoSQL.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            lComandoSQL.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End If
        Try
            ' The command runs here for the DBNull test, then runs again on the return below to
            ' read the value.
            If IsDBNull(lComandoSQL.ExecuteScalar()) Then
                Return Nothing
            End If
            Return CType(lComandoSQL.ExecuteScalar(), Integer)
        Catch lExSQL As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(lComandoSQL, lExSQL), lExSQL)
        Catch lEx As Exception
            Throw lEx
        End Try
    End Function

    ''' <summary>
    ''' Builds an insert command on the given connection but does not run it. Every parameter is
    ''' declared by name, type and size with no value, and _incluir fills the values. The last
    ''' argument of each Add names a source column, which only a DataAdapter would use.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim lSQLInsert As String = ParametroIntegracaoDALSQL._consultarSQLInsert()
        Dim lComandoSQL As New SqlCommand(lSQLInsert, CType(conexao, SqlClient.SqlConnection))
        lComandoSQL.Parameters.Add("@Cd_CondPagVendaACredito", SqlDbType.Int, 10, "Cd_CondPagVendaACredito")
        lComandoSQL.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        lComandoSQL.Parameters.Add("@Cd_TipoIntegracao", SqlDbType.Int, 10, "Cd_TipoIntegracao")
        lComandoSQL.Parameters.Add("@Ds_Conexao", SqlDbType.VarChar, 400, "Ds_Conexao")
        lComandoSQL.Parameters.Add("@Ds_DB", SqlDbType.VarChar, 100, "Ds_DB")
        lComandoSQL.Parameters.Add("@Ds_Login", SqlDbType.VarChar, 30, "Ds_Login")
        lComandoSQL.Parameters.Add("@Ds_Senha", SqlDbType.VarChar, 30, "Ds_Senha")
        lComandoSQL.Parameters.Add("@Ds_Servidor", SqlDbType.VarChar, 50, "Ds_Servidor")
        lComandoSQL.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        lComandoSQL.Parameters.Add("@Id_Empresa", SqlDbType.Int, 10, "Id_Empresa")
        lComandoSQL.Parameters.Add("@No_Porta", SqlDbType.Int, 10, "No_Porta")
        Return lComandoSQL
    End Function

    ''' <summary>
    ''' Declares the same eleven parameters as the insert helper, in the same order, for the text
    ''' from _consultarSQLUpdate. _alterar depends on each name existing here, because indexing
    ''' Parameters by a name that was never added throws.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim lSQLUpdate As String = ParametroIntegracaoDALSQL._consultarSQLUpdate()
        Dim lComandoSQL As New SqlCommand(lSQLUpdate, CType(conexao, SqlClient.SqlConnection))
        lComandoSQL.Parameters.Add("@Cd_CondPagVendaACredito", SqlDbType.Int, 10, "Cd_CondPagVendaACredito")
        lComandoSQL.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        lComandoSQL.Parameters.Add("@Cd_TipoIntegracao", SqlDbType.Int, 10, "Cd_TipoIntegracao")
        lComandoSQL.Parameters.Add("@Ds_Conexao", SqlDbType.VarChar, 400, "Ds_Conexao")
        lComandoSQL.Parameters.Add("@Ds_DB", SqlDbType.VarChar, 100, "Ds_DB")
        lComandoSQL.Parameters.Add("@Ds_Login", SqlDbType.VarChar, 30, "Ds_Login")
        lComandoSQL.Parameters.Add("@Ds_Senha", SqlDbType.VarChar, 30, "Ds_Senha")
        lComandoSQL.Parameters.Add("@Ds_Servidor", SqlDbType.VarChar, 50, "Ds_Servidor")
        lComandoSQL.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        lComandoSQL.Parameters.Add("@Id_Empresa", SqlDbType.Int, 10, "Id_Empresa")
        lComandoSQL.Parameters.Add("@No_Porta", SqlDbType.Int, 10, "No_Porta")
        Return lComandoSQL
    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection _
             , ByRef CdPessoaUsuaria As Int32) As Common.DbCommand
        Dim lSQLDelete As String = ParametroIntegracaoDALSQL._consultarSQLDelete()
        Dim lComandoSQL As New SqlCommand(lSQLDelete, CType(conexao, SqlClient.SqlConnection))
        lComandoSQL.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Return lComandoSQL
    End Function

End Class
