' Reads and writes combo product rows in SQL Server for the IComboProdutoDAL interface, taking
' every SQL text from ComboProdutoDALSQL and running it on the open connection held by the
' BancoDeDados argument. Private builder functions create SqlCommands with named, column-mapped
' parameters, and the interface methods fill those parameters from a ComboProdutoBO or from key
' arguments before executing them. Key filters are added only for non-zero values, and zero or
' Nothing fields are written as database NULL. Each SqlException is rethrown as
' ExecuteSqlException carrying the statement and its parameters, and readers are handed back open
' to the caller.
#Region "Imports"

Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor
Imports BriviLio.Valor.Comum.Seguranca

#End Region

Public Class ComboProdutoDALSqlServer
    Implements IComboProdutoDAL

#Region "Comandos de consulta (ComandoSQLTableAdapter)"
    ''' <summary>
    ''' Builds the insert command with one parameter per column, the fourth argument setting each
    ''' parameter's SourceColumn to the same-named column. Values stay empty here and are filled by
    ''' _incluir. The connection is passed as DbConnection but must actually be a SqlConnection, or
    ''' the implicit conversion in the SqlCommand constructor fails with a cast error.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim strSQLInsert As String = ComboProdutoDALSQL._consultarSQLInsert()

        Dim objCommand As New SqlCommand(strSQLInsert, conexao)
        objCommand.Parameters.Add("@Cd_ComboProduto", SqlDbType.Int, 10, "Cd_ComboProduto")
        objCommand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        objCommand.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        ' With a VarChar size of 40, at most 40 characters of the name are transmitted.
        objCommand.Parameters.Add("@Nm_ComboProduto", SqlDbType.VarChar, 40, "Nm_ComboProduto")
        objCommand.Parameters.Add("@Vl_Preco", SqlDbType.Decimal, 15, "Vl_Preco")
        objCommand.Parameters.Add("@Im_ComboProduto", SqlDbType.Image, 3000000, "Im_ComboProduto")
        objCommand.Parameters.Add("@Ic_Ativo", SqlDbType.Bit, 6, "Ic_Ativo")
        Return objCommand
    End Function

    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim strSQLUpdate As String = ComboProdutoDALSQL._consultarSQLUpdate()

        Dim objCommand As New SqlCommand(strSQLUpdate, conexao)
        objCommand.Parameters.Add("@Cd_ComboProduto", SqlDbType.Int, 10, "Cd_ComboProduto")
        objCommand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        objCommand.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        objCommand.Parameters.Add("@Nm_ComboProduto", SqlDbType.VarChar, 40, "Nm_ComboProduto")
        objCommand.Parameters.Add("@Vl_Preco", SqlDbType.Decimal, 15, "Vl_Preco")
        objCommand.Parameters.Add("@Im_ComboProduto", SqlDbType.Image, 3000000, "Im_ComboProduto")
        objCommand.Parameters.Add("@Ic_Ativo", SqlDbType.Bit, 6, "Ic_Ativo")
        Return objCommand
    End Function

    ''' <summary>
    ''' Declares only the two key parameters; their values are assigned by _excluir after this
    ''' function returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdComboProduto As Int32, ByRef CdPessoaUsuaria As Int32) As System.Data.Common.DbCommand
        Dim strSQLDelete As String = ComboProdutoDALSQL._consultarSQLDelete()

        Dim objCommand As New SqlCommand(strSQLDelete, conexao)
        objCommand.Parameters.Add("@Cd_ComboProduto", SqlDbType.Int, 10, "Cd_ComboProduto")
        objCommand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Return objCommand
    End Function

    ''' <summary>
    ''' Prepares the per-row checksum update, keyed by the same two columns as the delete;
    ''' _atualizarCheckSumDeRegistroPAF supplies the values.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim strSQLSelectCheckSumDeRegistro As String = ComboProdutoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL

        Dim objCommand As New SqlCommand(strSQLSelectCheckSumDeRegistro, conexao)
        objCommand.Parameters.Add("@Cd_ComboProduto", SqlDbType.Int, 10, "Cd_ComboProduto")
        objCommand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Return objCommand
    End Function

    ''' <summary>
    ''' The command has no parameters, so the table-level checksum text it runs must be complete on
    ''' its own.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim strSQLSelectCheckSumDeRegistro As String = ComboProdutoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL

        Dim objCommand As New SqlCommand(strSQLSelectCheckSumDeRegistro, conexao)
        Return objCommand
    End Function
#End Region

#Region "Funções de consulta (DataReader)"
    ''' <summary>
    ''' Returns an open reader over the filtered select. The caller owns it and must close it, and
    ''' while it is open the same connection cannot run another command unless multiple active
    ''' result sets are enabled. Each optional argument left at its default contributes no
    ''' parameter.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdComboProduto As Int32 = Nothing, Optional ByVal CdPessoaUsuaria As Int32 = Nothing, Optional ByVal NmComboProduto As String = "", Optional ByVal IcAtivo As Int32 = -1) As System.Data.Common.DbDataReader Implements IComboProdutoDAL._consultar
        ' The SQL text is built from the same four arguments, so its placeholders must match
        ' exactly the parameters added below.
        Dim StrSQLSelect As String = ComboProdutoDALSQL._consultarSQLSelect(CdComboProduto, CdPessoaUsuaria, NmComboProduto, IcAtivo)
        Dim Comando As New SqlCommand(StrSQLSelect, CType(BDados.Conexao, SqlConnection))

        ' For Int32, comparing with Nothing means comparing with 0, so a key of 0 counts as
        ' absent. For example, with CdComboProduto = 0 and CdPessoaUsuaria = 5, only
        ' @CdPessoaUsuaria is added.
        If CdComboProduto <> Nothing Then
            With Comando
                .Parameters.Add("@CdComboProduto", SqlDbType.Int)
                .Parameters.Item("@CdComboProduto").Value = CdComboProduto
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' VB string comparison treats Nothing as equal to the empty string, so both Nothing and ""
        ' skip the name filter.
        If NmComboProduto <> String.Empty Then
            With Comando
                .Parameters.Add("@NmComboProduto", SqlDbType.VarChar)
                .Parameters.Item("@NmComboProduto").Value = NmComboProduto
            End With
        End If

        ' -1 is the sentinel for no active-flag filter; any other value, such as 0 or 1, is sent
        ' as @IcAtivo.
        If Not (IcAtivo = -1) Then
            With Comando
                .Parameters.Add("@IcAtivo", SqlDbType.Int)
                .Parameters.Item("@IcAtivo").Value = IcAtivo
            End With
        End If

        Try
            Return Comando.ExecuteReader

        Catch excecaoSQL As SqlException
            ' Wraps the SQL Server error in a message that merges the statement with its parameter
            ' values and keeps the original as the inner exception. Other exceptions are rethrown
            ' with their type unchanged. Every method below handles errors the same way.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, excecaoSQL), excecaoSQL)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function

    ''' <summary>
    ''' Reads a single record by its two keys. As in _consultar, a zero key adds no parameter, and
    ''' the returned reader stays open for the caller.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdComboProduto As Int32, ByRef CdPessoaUsuaria As Int32) As System.Data.Common.DbDataReader Implements IComboProdutoDAL._obter
        Dim StrSQLSelect As String = ComboProdutoDALSQL._obterSQLSelect(CdComboProduto, CdPessoaUsuaria)
        Dim Comando As New SqlCommand(StrSQLSelect, CType(BDados.Conexao, SqlConnection))

        If CdComboProduto <> Nothing Then
            With Comando
                .Parameters.Add("@CdComboProduto", SqlDbType.Int)
                .Parameters.Item("@CdComboProduto").Value = CdComboProduto
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Return Comando.ExecuteReader

        Catch excecaoSQL As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, excecaoSQL), excecaoSQL)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function
#End Region

#Region "Métodos do DAO"
    ''' <summary>
    ''' Copies each field of the business object into the insert command and runs it on the
    ''' connection of BDados.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ComboProdutoBO As ComboProdutoBO) Implements IComboProdutoDAL._incluir
        Dim comando As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With ComboProdutoBO
            ' A key of 0 is written as NULL, not as 0.
            If .CdComboProduto <> Nothing Then
                comando.Parameters("@Cd_ComboProduto").Value = .CdComboProduto
            Else
                comando.Parameters("@Cd_ComboProduto").Value = Convert.DBNull
            End If

            If .CdPessoaUsuaria <> Nothing Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            ' NULL is sent only when the property itself returns DBNull.Value; any other value,
            ' including False, is sent unchanged.
            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            ' Only Nothing becomes NULL; an empty string is stored as an empty string.
            If Not (.NmComboProduto Is Nothing) Then
                comando.Parameters("@Nm_ComboProduto").Value = .NmComboProduto
            Else
                comando.Parameters("@Nm_ComboProduto").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlPreco) Then
                comando.Parameters("@Vl_Preco").Value = .VlPreco
            Else
                comando.Parameters("@Vl_Preco").Value = Convert.DBNull
            End If

            ' A missing image (Nothing) becomes NULL; a byte array is sent as the image parameter,
            ' which is declared with a size of 3000000.
            If Not (.ImComboProduto Is Nothing) Then
                comando.Parameters("@Im_ComboProduto").Value = .ImComboProduto
            Else
                comando.Parameters("@Im_ComboProduto").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcAtivo) Then
                comando.Parameters("@Ic_Ativo").Value = .IcAtivo
            Else
                comando.Parameters("@Ic_Ativo").Value = Convert.DBNull
            End If
        End With

        Try
            ' The affected-row count is discarded, so an insert that affects no row returns
            ' without any signal.
            comando.ExecuteNonQuery()

        Catch excecaoSQL As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, excecaoSQL), excecaoSQL)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same field-to-parameter mapping as _incluir, including zero keys becoming NULL, but
    ''' runs the update text. Which row changes depends on how that text uses the key parameters.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ComboProdutoBO As ComboProdutoBO) Implements IComboProdutoDAL._alterar
        Dim comando As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With ComboProdutoBO
            If .CdComboProduto <> Nothing Then
                comando.Parameters("@Cd_ComboProduto").Value = .CdComboProduto
            Else
                comando.Parameters("@Cd_ComboProduto").Value = Convert.DBNull
            End If

            If .CdPessoaUsuaria <> Nothing Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If Not (.NmComboProduto Is Nothing) Then
                comando.Parameters("@Nm_ComboProduto").Value = .NmComboProduto
            Else
                comando.Parameters("@Nm_ComboProduto").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlPreco) Then
                comando.Parameters("@Vl_Preco").Value = .VlPreco
            Else
                comando.Parameters("@Vl_Preco").Value = Convert.DBNull
            End If

            If Not (.ImComboProduto Is Nothing) Then
                comando.Parameters("@Im_ComboProduto").Value = .ImComboProduto
            Else
                comando.Parameters("@Im_ComboProduto").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcAtivo) Then
                comando.Parameters("@Ic_Ativo").Value = .IcAtivo
            Else
                comando.Parameters("@Ic_Ativo").Value = Convert.DBNull
            End If
        End With

        Try
            ' The returned row count is not checked, so finding no matching row is not reported as
            ' a failure here.
            comando.ExecuteNonQuery()

        Catch excecaoSQL As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, excecaoSQL), excecaoSQL)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by the two keys. Unlike in _incluir, the values are assigned directly, so a key of 0
    ''' is sent as 0 rather than as NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdComboProduto As Int32, ByRef CdPessoaUsuaria As Int32) Implements IComboProdutoDAL._excluir
        Dim comando As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdComboProduto, CdPessoaUsuaria)
        comando.Parameters("@Cd_ComboProduto").Value = CdComboProduto
        comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        Try
            comando.ExecuteNonQuery()

        Catch excecaoSQL As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, excecaoSQL), excecaoSQL)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the existence query returns a non-empty first value, with the keys bound
    ''' under the same zero-means-absent rule as _obter.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdComboProduto As Int32, ByRef CdPessoaUsuaria As Int32) As Boolean Implements IComboProdutoDAL._existe
        Dim StrSQLSelect As String = ComboProdutoDALSQL._existeSQLSelect(CdComboProduto, CdPessoaUsuaria)
        Dim Comando As New SqlCommand(StrSQLSelect, CType(BDados.Conexao, SqlConnection))

        If CdComboProduto <> Nothing Then
            With Comando
                .Parameters.Add("@CdComboProduto", SqlDbType.Int)
                .Parameters.Item("@CdComboProduto").Value = CdComboProduto
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' When the query returns no rows, ExecuteScalar yields Nothing, which converts to a
            ' Nothing string. VB treats that as equal to the empty string, so the result is False.
            ' Any non-empty value, for example "1", gives True.
            Dim StrRetorno As String = CType(Comando.ExecuteScalar, String)
            Return (StrRetorno <> String.Empty)

        Catch excecaoSQL As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, excecaoSQL), excecaoSQL)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function

    ''' <summary>
    ''' Returns the first column of the identifier query as Int32. If the query yields no row,
    ''' converting Nothing gives 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements IComboProdutoDAL._consultarIdentificador
        Dim StrSQLSelectIdentificador As String = ComboProdutoDALSQL._consultarSQLSelectIdentificador()
        Dim Comando As New SqlCommand(StrSQLSelectIdentificador, CType(BDados.Conexao, SqlConnection))

        Try
            Return CType(Comando.ExecuteScalar, Int32)

        Catch excecaoSQL As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, excecaoSQL), excecaoSQL)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function
#End Region

#Region "Métodos usados para rotina de Pdv"
    ''' <summary>
    ''' Reads one record's checksum value by its two keys, using the same zero-means-absent
    ''' parameter rule as _obter.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdComboProduto As Int32, ByRef CdPessoaUsuaria As Int32) As Int32 Implements IComboProdutoDAL._obterNoCheckSum
        Dim StrSQLSelect As String = ComboProdutoDALSQL._obterNoCheckSumSQLSelect(CdComboProduto, CdPessoaUsuaria)
        Dim Comando As New SqlCommand(StrSQLSelect, CType(BDados.Conexao, SqlConnection))

        If CdComboProduto <> Nothing Then
            With Comando
                .Parameters.Add("@CdComboProduto", SqlDbType.Int)
                .Parameters.Item("@CdComboProduto").Value = CdComboProduto
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' ExecuteScalar runs here and again below, so the query executes twice when the value
            ' is not NULL. A NULL checksum returns 0. With no row, the second call yields Nothing,
            ' which also converts to 0.
            If IsDBNull(Comando.ExecuteScalar) Then
                Return 0
            Else
                Return CType(Comando.ExecuteScalar, Int32)
            End If

        Catch excecaoSQL As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, excecaoSQL), excecaoSQL)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function

    ''' <summary>
    ''' Runs the per-row checksum update for the record identified by the object's two keys, sending
    ''' zero keys as NULL as _incluir does.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ComboProdutoBO As ComboProdutoBO) Implements IComboProdutoDAL._atualizarCheckSumDeRegistroPAF
        Dim comando As System.Data.Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With ComboProdutoBO
            If .CdComboProduto <> Nothing Then
                comando.Parameters("@Cd_ComboProduto").Value = .CdComboProduto
            Else
                comando.Parameters("@Cd_ComboProduto").Value = Convert.DBNull
            End If

            If .CdPessoaUsuaria <> Nothing Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
        End With

        Try
            comando.ExecuteNonQuery()

        Catch excecaoSQL As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, excecaoSQL), excecaoSQL)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-level checksum update, which needs nothing but the open connection in BDados.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IComboProdutoDAL._atualizarCheckSumDeTabelaPAF
        Dim comando As System.Data.Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            comando.ExecuteNonQuery()

        Catch excecaoSQL As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, excecaoSQL), excecaoSQL)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the table validation query yields a value equal to 0; a result of 0
    ''' gives True and 4 gives False. The comparison of the Object result with 0 depends on late
    ''' binding.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IComboProdutoDAL._validarCheckSumDeTabelaPAF
        Dim StrSQLSelectValidarCheckSumDeTabela As String = ComboProdutoDALSQL._selectValidarCheckSumDeTabelaPAFSQL
        Dim Comando As New SqlCommand(StrSQLSelectValidarCheckSumDeTabela, CType(BDados.Conexao, SqlConnection))
        Dim ICSRetorno As Boolean = False

        Try
            If Comando.ExecuteScalar = 0 Then
                ICSRetorno = True
            End If
            Return ICSRetorno

        Catch excecaoSQL As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, excecaoSQL), excecaoSQL)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function

    ''' <summary>
    ''' Checks one record's checksum by passing the object's two keys to the validation query, and
    ''' returns True only when the scalar equals 0.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ComboProdutoBO As ComboProdutoBO) As Boolean Implements IComboProdutoDAL._validarCheckSumDeRegistroPAF
        Dim StrSQLSelectValidarCheckSumDeRegistro As String = ComboProdutoDALSQL._selectValidarCheckSumDeRegistroPAFSQL
        Dim Comando As New SqlCommand(StrSQLSelectValidarCheckSumDeRegistro, CType(BDados.Conexao, SqlConnection))
        ' Not initialised explicitly, but a Boolean starts as False, so any non-zero result
        ' returns False.
        Dim ICSRetorno As Boolean

        ' The parameters are declared here rather than in a builder function, using the same
        ' underscored names as the insert and update commands.
        Comando.Parameters.Add("@Cd_ComboProduto", SqlDbType.Int, 10, "Cd_ComboProduto")
        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        With ComboProdutoBO
            If .CdComboProduto <> Nothing Then
                Comando.Parameters("@Cd_ComboProduto").Value = .CdComboProduto
            Else
                Comando.Parameters("@Cd_ComboProduto").Value = Convert.DBNull
            End If

            If .CdPessoaUsuaria <> Nothing Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
        End With

        Try
            If Comando.ExecuteScalar = 0 Then
                ICSRetorno = True
            End If
            Return ICSRetorno

        Catch excecaoSQL As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, excecaoSQL), excecaoSQL)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function
#End Region
End Class
