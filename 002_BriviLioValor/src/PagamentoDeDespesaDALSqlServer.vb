' Runs the SQL Server side of the expense payment data access interface. Each interface method
' gets its SQL text from PagamentoDeDespesaDALSQL and wraps it in a SqlCommand on BDados.Conexao.
' It binds the composite key (CdPagamento, CdPessoaUsuaria, NoDespesa) and any other column
' values, then runs the command as a reader, a scalar or a non-query. Read methods bind only the
' key parts that are non-zero, while write methods bind every parameter and send zero keys as
' DBNull. The private helpers at the end prebuild the parameter collections for the insert,
' update, delete and checksum commands. Nothing here opens or closes the connection, so it must
' already be open when any method runs.
Imports BriviLio.Valor.Controlador
Imports System.Data.Common
Imports System.Data.SqlClient

''' <summary>
''' The interface members are declared Private, so outside code reaches them only through an
''' IPagamentoDeDespesaDAL reference, not through a PagamentoDeDespesaDALSqlServer variable.
''' </summary>
Public Class PagamentoDeDespesaDALSqlServer
    Implements IPagamentoDeDespesaDAL

    ''' <summary>
    ''' Returns a reader over the rows the generated query selects. A zero argument means that key
    ''' part is not bound, so a call with every default binds no parameters at all. The reader stays
    ''' attached to BDados.Conexao, and the caller must close it before running another command on
    ''' that connection unless the connection allows multiple active result sets.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdPagamento As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional NoDespesa As Integer = 0) As DbDataReader Implements IPagamentoDeDespesaDAL._consultar

        Dim SQL As String = PagamentoDeDespesaDALSQL._consultarSQLSelect(CdPagamento, CdPessoaUsuaria, NoDespesa)
        Dim cmdSQL As SqlClient.SqlCommand = New SqlClient.SqlCommand(SQL, BDados.Conexao)
        ' A parameter is added only for a non-zero value, so the SQL text built for these same
        ' arguments must not reference a skipped parameter. For example, CdPagamento=5 with the
        ' others 0 binds only @CdPagamento.
        If CdPagamento <> 0 Then
            With cmdSQL
                .Parameters.Add("@CdPagamento", SqlDbType.Int)
                .Parameters("@CdPagamento").Value = CdPagamento
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With cmdSQL
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoDespesa <> 0 Then
            With cmdSQL
                .Parameters.Add("@NoDespesa", SqlDbType.Int)
                .Parameters("@NoDespesa").Value = NoDespesa
            End With
        End If

        ' A SqlException is rethrown as ExecuteSqlException. Its message is built by
        ' MergeSqlEParametro from the command and the error, and the original error is kept as the
        ' inner exception. Other exceptions go on to the caller. Every executing method below
        ' handles errors this same way.
        Try
            Return cmdSQL.ExecuteReader
        Catch sqlExcecao As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmdSQL, sqlExcecao), sqlExcecao)
        Catch excecao As Exception
            Throw excecao
        End Try

    End Function

    ''' <summary>
    ''' Binds the key the same way as _consultar, skipping zero parts, but takes its text from
    ''' _obterSQLSelect. The ByRef arguments are only read, so the caller's variables come back
    ''' unchanged. The returned reader has the same open-reader rule on the shared connection.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoDespesa As Integer) As DbDataReader Implements IPagamentoDeDespesaDAL._obter


        Dim SQL As String = PagamentoDeDespesaDALSQL._obterSQLSelect(CdPagamento, CdPessoaUsuaria, NoDespesa)
        Dim cmdSQL As SqlClient.SqlCommand = New SqlClient.SqlCommand(SQL, BDados.Conexao)
        If CdPagamento <> 0 Then
            With cmdSQL
                .Parameters.Add("@CdPagamento", SqlDbType.Int)
                .Parameters("@CdPagamento").Value = CdPagamento
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With cmdSQL
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoDespesa <> 0 Then
            With cmdSQL
                .Parameters.Add("@NoDespesa", SqlDbType.Int)
                .Parameters("@NoDespesa").Value = NoDespesa
            End With
        End If

        Try
            Return cmdSQL.ExecuteReader
        Catch sqlExcecao As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmdSQL, sqlExcecao), sqlExcecao)
        Catch excecao As Exception
            Throw excecao
        End Try

    End Function

    ''' <summary>
    ''' Fills the prebuilt insert command from the business object and runs it. Any key part equal
    ''' to zero is sent as DBNull rather than 0, so the insert text gets NULL for it.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef PagamentoDeDespesaBO As PagamentoDeDespesaBO) Implements IPagamentoDeDespesaDAL._incluir


        ' The helper has already created all four parameters, so this code only assigns their
        ' values by name. A name mismatch here would fail when the collection is indexed.
        Dim cmdSQL As DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With PagamentoDeDespesaBO
            If .CdPagamento <> 0 Then
                cmdSQL.Parameters("@Cd_Pagamento").Value = .CdPagamento
            Else
                cmdSQL.Parameters("@Cd_Pagamento").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmdSQL.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmdSQL.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' The flag is tested with IsDBNull rather than compared with zero, so a False value is
            ' still sent as a bit. Only a DBNull value becomes NULL.
            If Not IsDBNull(.IcSincronizado) Then
                cmdSQL.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmdSQL.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NoDespesa <> 0 Then
                cmdSQL.Parameters("@No_Despesa").Value = .NoDespesa
            Else
                cmdSQL.Parameters("@No_Despesa").Value = Convert.DBNull
            End If

        End With

        Try
            cmdSQL.ExecuteNonQuery()
        Catch sqlExcecao As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmdSQL, sqlExcecao), sqlExcecao)
        Catch excecao As Exception
            Throw excecao
        End Try

    End Sub

    ''' <summary>
    ''' Uses exactly the same value mapping as _incluir, but against the update text. The two blocks
    ''' must change together if a column is added or renamed.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef PagamentoDeDespesaBO As PagamentoDeDespesaBO) Implements IPagamentoDeDespesaDAL._alterar


        ' The update command carries the same four parameter names and types as the insert
        ' command.
        Dim cmdSQL As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With PagamentoDeDespesaBO
            If .CdPagamento <> 0 Then
                cmdSQL.Parameters("@Cd_Pagamento").Value = .CdPagamento
            Else
                cmdSQL.Parameters("@Cd_Pagamento").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmdSQL.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmdSQL.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmdSQL.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmdSQL.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NoDespesa <> 0 Then
                cmdSQL.Parameters("@No_Despesa").Value = .NoDespesa
            Else
                cmdSQL.Parameters("@No_Despesa").Value = Convert.DBNull
            End If

        End With

        Try
            cmdSQL.ExecuteNonQuery()
        Catch sqlExcecao As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmdSQL, sqlExcecao), sqlExcecao)
        Catch excecao As Exception
            Throw excecao
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the insert and update paths, all three key values are bound as given. A zero key part
    ''' is sent as 0, not DBNull.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoDespesa As Integer) Implements IPagamentoDeDespesaDAL._excluir


        ' The command comes back with its three parameters already created, and the values are
        ' assigned on the next lines.
        Dim cmdSQL As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPagamento, CdPessoaUsuaria, NoDespesa)
        cmdSQL.Parameters("@Cd_Pagamento").Value = CdPagamento
        cmdSQL.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        cmdSQL.Parameters("@No_Despesa").Value = NoDespesa
        Try
            cmdSQL.ExecuteNonQuery()
        Catch sqlExcecao As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmdSQL, sqlExcecao), sqlExcecao)
        Catch excecao As Exception
            Throw excecao
        End Try

    End Sub

    ''' <summary>
    ''' Binds the key parts like _consultar and reads a single scalar to decide whether a match
    ''' exists.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoDespesa As Integer) As Boolean Implements IPagamentoDeDespesaDAL._existe

        Dim SQL As String = PagamentoDeDespesaDALSQL._existeSQLSelect(CdPagamento, CdPessoaUsuaria, NoDespesa)
        Dim cmdSQL As SqlClient.SqlCommand = New SqlClient.SqlCommand(SQL, BDados.Conexao)

        If CdPagamento <> 0 Then
            With cmdSQL
                .Parameters.Add("@CdPagamento", SqlDbType.Int)
                .Parameters("@CdPagamento").Value = CdPagamento
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmdSQL
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoDespesa <> 0 Then
            With cmdSQL
                .Parameters.Add("@NoDespesa", SqlDbType.Int)
                .Parameters("@NoDespesa").Value = NoDespesa
            End With
        End If

        Try
            ' The scalar object is converted to String. When the query returns no row,
            ' ExecuteScalar gives Nothing, and VB compares Nothing as equal to String.Empty, so
            ' the method returns False. A first column such as "1" gives True.
            Dim resultado As String = cmdSQL.ExecuteScalar
            If resultado <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch sqlExcecao As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmdSQL, sqlExcecao), sqlExcecao)
        Catch excecao As Exception
            Throw excecao
        End Try

    End Function

    ''' <summary>
    ''' Runs a parameterless query from _consultarSQLSelectIdentificador. It returns the first
    ''' column of the first row, implicitly converted to Integer.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IPagamentoDeDespesaDAL._consultarIdentificador
        Dim SQL As String = PagamentoDeDespesaDALSQL._consultarSQLSelectIdentificador()
        Dim cmdSQL As SqlClient.SqlCommand = New SqlClient.SqlCommand(SQL, BDados.Conexao)

        Try
            Return cmdSQL.ExecuteScalar
        Catch sqlExcecao As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmdSQL, sqlExcecao), sqlExcecao)
        Catch excecao As Exception
            Throw excecao
        End Try

    End Function
    ''' <summary>
    ''' Returns the stored checksum number for one key, with the key parts bound like _consultar.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoDespesa As Integer) As Integer Implements IPagamentoDeDespesaDAL._obterNoCheckSum

        Dim SQL As String = PagamentoDeDespesaDALSQL._obterNoCheckSumSQLSelect(CdPagamento, CdPessoaUsuaria, NoDespesa)
        Dim cmdSQL As SqlClient.SqlCommand = New SqlClient.SqlCommand(SQL, BDados.Conexao)
        If CdPagamento <> 0 Then
            With cmdSQL
                .Parameters.Add("@CdPagamento", SqlDbType.Int)
                .Parameters("@CdPagamento").Value = CdPagamento
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With cmdSQL
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoDespesa <> 0 Then
            With cmdSQL
                .Parameters.Add("@NoDespesa", SqlDbType.Int)
                .Parameters("@NoDespesa").Value = NoDespesa
            End With
        End If

        Try
            ' A NULL scalar gives 0. Otherwise the query is executed a second time, and the value
            ' of that second run is converted to Integer and returned.
            If IsDBNull(cmdSQL.ExecuteScalar) Then
                Return 0
            End If
            Return cmdSQL.ExecuteScalar
        Catch sqlExcecao As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmdSQL, sqlExcecao), sqlExcecao)
        Catch excecao As Exception
            Throw excecao
        End Try

    End Function

    ''' <summary>
    ''' Runs the per-record checksum update for the object's key. Only the three key parts are
    ''' bound, with zero sent as DBNull. IcSincronizado is not passed to this command.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PagamentoDeDespesaBO As PagamentoDeDespesaBO) Implements IPagamentoDeDespesaDAL._atualizarCheckSumDeRegistroPAF


        ' The parameters are prebuilt by _obterComandoCheckSumDeRegistroPAF with the underscore
        ' names (@Cd_Pagamento and so on), not the names used by the read methods.
        Dim cmdSQL As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With PagamentoDeDespesaBO
            If .CdPagamento <> 0 Then
                cmdSQL.Parameters("@Cd_Pagamento").Value = .CdPagamento
            Else
                cmdSQL.Parameters("@Cd_Pagamento").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmdSQL.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmdSQL.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .NoDespesa <> 0 Then
                cmdSQL.Parameters("@No_Despesa").Value = .NoDespesa
            Else
                cmdSQL.Parameters("@No_Despesa").Value = Convert.DBNull
            End If

        End With

        Try
            cmdSQL.ExecuteNonQuery()
        Catch sqlExcecao As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmdSQL, sqlExcecao), sqlExcecao)
        Catch excecao As Exception
            Throw excecao
        End Try

    End Sub

    ''' <summary>
    ''' Runs the table-wide checksum update, which takes no parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IPagamentoDeDespesaDAL._atualizarCheckSumDeTabelaPAF
        Dim cmdSQL As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            cmdSQL.ExecuteNonQuery()
        Catch sqlExcecao As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmdSQL, sqlExcecao), sqlExcecao)
        Catch excecao As Exception
            Throw excecao
        End Try

    End Sub

    ''' <summary>
    ''' Reports the table checksum as valid only when the validation query returns 0.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IPagamentoDeDespesaDAL._validarCheckSumDeTabelaPAF
        Dim SQL As String = PagamentoDeDespesaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim cmdSQL As SqlClient.SqlCommand = New SqlClient.SqlCommand(SQL, BDados.Conexao)


        Dim resultadoEhValido As Boolean = False
        Try
            ' The returned object is compared with 0 through implicit conversion. A result of 0
            ' gives True, and any other number, for example 2, leaves the default False.
            If cmdSQL.ExecuteScalar = 0 Then
                resultadoEhValido = True
            End If
            Return resultadoEhValido
        Catch sqlExcecao As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmdSQL, sqlExcecao), sqlExcecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function

    ''' <summary>
    ''' Checks one record's checksum, binding the key with zero sent as DBNull, the same way
    ''' _atualizarCheckSumDeRegistroPAF does. Both methods therefore address the same record for a
    ''' given business object.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PagamentoDeDespesaBO As PagamentoDeDespesaBO) As Boolean Implements IPagamentoDeDespesaDAL._validarCheckSumDeRegistroPAF

        Dim SQL As String = PagamentoDeDespesaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim cmdSQL As SqlClient.SqlCommand = New SqlClient.SqlCommand(SQL, BDados.Conexao)
        ' Unlike the other checksum paths, the parameters are created inline here instead of in a
        ' helper. They use the same names, types and source columns.
        cmdSQL.Parameters.Add("@Cd_Pagamento", SqlDbType.Int, 10, "Cd_Pagamento")
        cmdSQL.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmdSQL.Parameters.Add("@No_Despesa", SqlDbType.Int, 10, "No_Despesa")
        ' Defaults to False, so any non-zero scalar leads to a False result.
        Dim resultadoEhValido As Boolean
        With PagamentoDeDespesaBO
            If .CdPagamento <> 0 Then
                cmdSQL.Parameters("@Cd_Pagamento").Value = .CdPagamento
            Else
                cmdSQL.Parameters("@Cd_Pagamento").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmdSQL.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmdSQL.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .NoDespesa <> 0 Then
                cmdSQL.Parameters("@No_Despesa").Value = .NoDespesa
            Else
                cmdSQL.Parameters("@No_Despesa").Value = Convert.DBNull
            End If

        End With
        Try
            ' Only an exact 0 makes the record valid. The comparison converts the scalar
            ' implicitly.
            If cmdSQL.ExecuteScalar = 0 Then
                resultadoEhValido = True
            End If
            Return resultadoEhValido
        Catch sqlExcecao As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmdSQL, sqlExcecao), sqlExcecao)
        Catch excecao As Exception
            Throw excecao
        End Try

    End Function


#Region "Comandos de conexão com o BD"

    ''' <summary>
    ''' Builds the insert command with typed parameters but no values. _incluir fills them by name,
    ''' so these names must match both that method and the insert SQL. The fourth argument sets the
    ''' parameter's source column, which a data adapter would read but direct execution does not.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        Dim SQL As String = PagamentoDeDespesaDALSQL._consultarSQLInsert()
        Dim cmdSQL As New SqlClient.SqlCommand(SQL, conexao)

        cmdSQL.Parameters.Add("@Cd_Pagamento", SqlDbType.Int, 10, "Cd_Pagamento")
        cmdSQL.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ' The bit parameter is sized 6 while the int parameters are sized 10, and the int
        ' parameters match those used by the other commands.
        cmdSQL.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmdSQL.Parameters.Add("@No_Despesa", SqlDbType.Int, 10, "No_Despesa")

        Return cmdSQL

    End Function

    ''' <summary>
    ''' Creates the same parameter set as _consultarComandoIncluir, but over the update text.
    ''' _alterar depends on these four names.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        Dim SQL As String = PagamentoDeDespesaDALSQL._consultarSQLUpdate()
        Dim cmdSQL As New SqlClient.SqlCommand(SQL, conexao)

        cmdSQL.Parameters.Add("@Cd_Pagamento", SqlDbType.Int, 10, "Cd_Pagamento")
        cmdSQL.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmdSQL.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmdSQL.Parameters.Add("@No_Despesa", SqlDbType.Int, 10, "No_Despesa")

        Return cmdSQL

    End Function

    ''' <summary>
    ''' Creates the delete command with the three key parameters and no values. _excluir assigns the
    ''' values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoDespesa As Integer) As DbCommand

        Dim SQL As String = PagamentoDeDespesaDALSQL._consultarSQLDelete()
        Dim cmdSQL As New SqlClient.SqlCommand(SQL, conexao)
        cmdSQL.Parameters.Add("@Cd_Pagamento", SqlDbType.Int, 10, "Cd_Pagamento")
        cmdSQL.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmdSQL.Parameters.Add("@No_Despesa", SqlDbType.Int, 10, "No_Despesa")
        Return cmdSQL

    End Function

    ''' <summary>
    ''' Prebuilds the per-record checksum update with the three key parameters only, matching what
    ''' _atualizarCheckSumDeRegistroPAF assigns.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand

        Dim SQL As String = PagamentoDeDespesaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim cmdSQL As New SqlClient.SqlCommand(SQL, conexao)
        cmdSQL.Parameters.Add("@Cd_Pagamento", SqlDbType.Int, 10, "Cd_Pagamento")
        cmdSQL.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmdSQL.Parameters.Add("@No_Despesa", SqlDbType.Int, 10, "No_Despesa")
        Return cmdSQL

    End Function

    ''' <summary>
    ''' Wraps the table-wide checksum update text in a command with no parameters.
    ''' _atualizarCheckSumDeTabelaPAF runs it as is.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String = PagamentoDeDespesaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim cmdSQL As New SqlClient.SqlCommand(SQL, conexao)
        Return cmdSQL

    End Function

#End Region

End Class
