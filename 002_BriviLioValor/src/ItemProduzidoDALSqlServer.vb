' Reads and writes item-produced rows in SQL Server for the IItemProduzidoDAL contract. Each
' operation builds a SqlCommand on the connection carried by the BancoDeDados argument, and that
' connection must already be open. The query text comes from ItemProduzidoDALSQL. The three key
' codes (person-user, production, product) become @-parameters, and a key of 0 counts as absent
' because an Integer compared with Nothing is compared with 0. Insert and update fill the same
' six-parameter layout from an ItemProduzidoBO, while delete sets only the three keys. Every
' SqlException is rewrapped as ExecuteSqlException so that it carries the command details.
Imports BriviLio.Valor.Comum

Public Class ItemProduzidoDALSqlServer
    Implements IItemProduzidoDAL


    ''' <summary>
    ''' Returns an open data reader over the rows selected by whichever keys are nonzero. Optional
    ''' arguments default to 0, so leaving a key out and passing 0 have the same effect. The caller
    ''' owns the reader and must close it before the connection can run another command, unless the
    ''' connection allows multiple active result sets.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal CdProducaoProduto As Integer = Nothing, Optional ByVal CdProduto As Integer = Nothing) As Global.System.Data.Common.DbDataReader Implements Global.BriviLio.Valor.IItemProduzidoDAL._consultar
        Dim SQL As String
        Dim Comando As SqlClient.SqlCommand

        ' The same three values go to the SQL builder, so the placeholders it emits must match the
        ' parameters added below. For example, a call with (5, 0, 9) binds only @CdPessoaUsuaria
        ' and @CdProduto.
        SQL = ItemProduzidoDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdProducaoProduto, CdProduto)

        Comando = New SqlClient.SqlCommand(SQL, BDados.Conexao)

        ' Comparing an Integer with Nothing tests it against 0, so a key of 0 is never bound as a
        ' parameter.
        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProducaoProduto <> Nothing Then
            With Comando
                .Parameters.Add("@CdProducaoProduto", SqlDbType.Int)
                .Parameters("@CdProducaoProduto").Value = CdProducaoProduto
            End With
        End If

        If CdProduto <> Nothing Then
            With Comando
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        Try
            _consultar = Comando.ExecuteReader
        Catch excecao As SqlClient.SqlException
            ' The SQL error is rewrapped with text built from the command and the error, and the
            ' original is kept as the inner exception. Other exception types are thrown again
            ' unchanged.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try

    End Function
    ''' <summary>
    ''' Follows the same flow as _consultar, but the signature requires all three keys. ByRef would
    ''' let this method write the keys back, and it never does.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados,
                            ByRef CdPessoaUsuaria As Integer,
                            ByRef CdProducaoProduto As Integer,
                            ByRef CdProduto As Integer) As Global.System.Data.Common.DbDataReader Implements Global.BriviLio.Valor.IItemProduzidoDAL._obter
        Dim SQL As String
        Dim Comando As SqlClient.SqlCommand

        ' A zero key is left unbound below, so the SQL text built here must expect the same subset
        ' of keys.
        SQL = ItemProduzidoDALSQL._obterSQLSelect(CdPessoaUsuaria, CdProducaoProduto, CdProduto)
        Comando = New SqlClient.SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProducaoProduto <> Nothing Then
            With Comando
                .Parameters.Add("@CdProducaoProduto", SqlDbType.Int)
                .Parameters("@CdProducaoProduto").Value = CdProducaoProduto
            End With
        End If

        If CdProduto <> Nothing Then
            With Comando
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        Try
            _obter = Comando.ExecuteReader
        Catch excecao As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function
    ''' <summary>
    ''' Binds each field of ItemProduzidoBO into the insert command and runs it. A field that is
    ''' DBNull is sent as SQL NULL, and so is any of the three key codes that is 0.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ItemProduzidoBO As ItemProduzidoBO) Implements Global.BriviLio.Valor.IItemProduzidoDAL._incluir
        Dim Comando As Data.Common.DbCommand
        ' The command arrives with all six parameters declared but no values, so every branch
        ' below must set one.
        Comando = _consultarComandoIncluir(BDados.Conexao)
        With ItemProduzidoBO
            If Not IsDBNull(.CdKardex) Then
                Comando.Parameters("@Cd_Kardex").Value = .CdKardex
            Else
                Comando.Parameters("@Cd_Kardex").Value = System.Convert.DBNull
            End If
            ' The key codes are tested against Nothing rather than with IsDBNull, so a code of 0
            ' is stored as NULL instead of 0.
            If .CdPessoaUsuaria <> Nothing Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            If .CdProducaoProduto <> Nothing Then
                Comando.Parameters("@Cd_ProducaoProduto").Value = .CdProducaoProduto
            Else
                Comando.Parameters("@Cd_ProducaoProduto").Value = System.Convert.DBNull
            End If
            If .CdProduto <> Nothing Then
                Comando.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                Comando.Parameters("@Cd_Produto").Value = System.Convert.DBNull
            End If
            ' Fields other than the three key codes are checked with IsDBNull, so 0 passes through
            ' as a real value here.
            If Not IsDBNull(.IcSincronizado) Then
                Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Comando.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.QtUnidade) Then
                Comando.Parameters("@Qt_Unidade").Value = .QtUnidade
            Else
                Comando.Parameters("@Qt_Unidade").Value = System.Convert.DBNull
            End If
        End With
        Try
            Comando.ExecuteNonQuery()
        Catch excecao As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Sub
    ''' <summary>
    ''' Fills the update command exactly as _incluir fills the insert command. The update SQL text
    ''' from ItemProduzidoDALSQL decides which of these columns act as match keys and which are
    ''' overwritten.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ItemProduzidoBO As ItemProduzidoBO) Implements Global.BriviLio.Valor.IItemProduzidoDAL._alterar
        Dim Comando As Data.Common.DbCommand
        ' The update command uses the same parameter names as the insert command, so both bodies
        ' must be changed together if a column is added.
        Comando = _consultarComandoAtualizar(BDados.Conexao)
        With ItemProduzidoBO
            If Not IsDBNull(.CdKardex) Then
                Comando.Parameters("@Cd_Kardex").Value = .CdKardex
            Else
                Comando.Parameters("@Cd_Kardex").Value = System.Convert.DBNull
            End If
            If .CdPessoaUsuaria <> Nothing Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            If .CdProducaoProduto <> Nothing Then
                Comando.Parameters("@Cd_ProducaoProduto").Value = .CdProducaoProduto
            Else
                Comando.Parameters("@Cd_ProducaoProduto").Value = System.Convert.DBNull
            End If
            If .CdProduto <> Nothing Then
                Comando.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                Comando.Parameters("@Cd_Produto").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Comando.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.QtUnidade) Then
                Comando.Parameters("@Qt_Unidade").Value = .QtUnidade
            Else
                Comando.Parameters("@Qt_Unidade").Value = System.Convert.DBNull
            End If
        End With
        Try
            Comando.ExecuteNonQuery()
        Catch excecao As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Sub
    ''' <summary>
    ''' Deletes by the three keys. Unlike the other methods, it binds the values unconditionally, so
    ''' a key of 0 is sent as 0 rather than omitted or sent as NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProducaoProduto As Integer, ByRef CdProduto As Integer) Implements Global.BriviLio.Valor.IItemProduzidoDAL._excluir
        Dim Comando As Data.Common.DbCommand
        ' The keys passed here are not used to build the command; the next three lines assign them
        ' to the parameters.
        Comando = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdProducaoProduto, CdProduto)
        Comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        Comando.Parameters("@Cd_ProducaoProduto").Value = CdProducaoProduto
        Comando.Parameters("@Cd_Produto").Value = CdProduto
        Try
            Comando.ExecuteNonQuery()
        Catch excecao As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Sub
    ''' <summary>
    ''' Runs a scalar query for the given keys and returns True when the first column of the first
    ''' row converts to a non-empty string.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProducaoProduto As Integer, ByRef CdProduto As Integer) As Boolean Implements Global.BriviLio.Valor.IItemProduzidoDAL._existe
        Dim SQL As String
        Dim Comando As SqlClient.SqlCommand
        Dim Resultado As String

        ' As with the reader queries, only nonzero keys are bound below, so the builder's text
        ' must agree on which keys are present.
        SQL = ItemProduzidoDALSQL._existeSQLSelect(CdPessoaUsuaria, CdProducaoProduto, CdProduto)
        Comando = New SqlClient.SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProducaoProduto <> Nothing Then
            With Comando
                .Parameters.Add("@CdProducaoProduto", SqlDbType.Int)
                .Parameters("@CdProducaoProduto").Value = CdProducaoProduto
            End With
        End If

        If CdProduto <> Nothing Then
            With Comando
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        Try
            Resultado = CStr(Comando.ExecuteScalar)
            ' When no row comes back, ExecuteScalar returns Nothing and CStr keeps it Nothing. VB
            ' string comparison treats Nothing as equal to String.Empty, so the result is False.
            If Not Resultado = String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch excecao As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function
    ''' <summary>
    ''' Returns the integer from a scalar query with no parameters taken from ItemProduzidoDALSQL.
    ''' CInt converts the first column of the first row.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements Global.BriviLio.Valor.IItemProduzidoDAL._consultarIdentificador
        Dim SQL As String
        Dim Comando As SqlClient.SqlCommand

        SQL = ItemProduzidoDALSQL._consultarSQLSelectIdentificador
        Comando = New SqlClient.SqlCommand(SQL, BDados.Conexao)

        Try
            Return CInt(Comando.ExecuteScalar)
        Catch excecao As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function
    ''' <summary>
    ''' Returns the scalar from the checksum query for the given keys, or 0 when that scalar is
    ''' DBNull.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProducaoProduto As Integer, ByRef CdProduto As Integer) As Integer Implements Global.BriviLio.Valor.IItemProduzidoDAL._obterNoCheckSum
        Dim SQL As String
        Dim Comando As SqlClient.SqlCommand

        SQL = ItemProduzidoDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdProducaoProduto, CdProduto)
        Comando = New SqlClient.SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProducaoProduto <> Nothing Then
            With Comando
                .Parameters.Add("@CdProducaoProduto", SqlDbType.Int)
                .Parameters("@CdProducaoProduto").Value = CdProducaoProduto
            End With
        End If

        If CdProduto <> Nothing Then
            With Comando
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        Try
            ' The query runs once for the DBNull test and again to read the value, so the database
            ' sees two executions of the same statement.
            If Not IsDBNull(Comando.ExecuteScalar()) Then
                Return CInt(Comando.ExecuteScalar)
            Else
                Return 0
            End If
        Catch excecao As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function

    ''' <summary>
    ''' Builds the insert command with its six parameters declared but with no values; _incluir sets
    ''' each Value afterwards. The fourth argument of Add maps each parameter to a source column of
    ''' the same name, which matters only when the command is used with a data adapter.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim Comando As Data.SqlClient.SqlCommand
        Dim SQL As String
        SQL = ItemProduzidoDALSQL._consultarSQLInsert
        ' CType requires the supplied DbConnection to be a SqlConnection. A connection from any
        ' other provider throws InvalidCastException here.
        Comando = New Data.SqlClient.SqlCommand(SQL, CType(conexao, Data.SqlClient.SqlConnection))
        Comando.Parameters.Add("@Cd_Kardex", SqlDbType.Int, 10, "Cd_Kardex")
        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@Cd_ProducaoProduto", SqlDbType.Int, 10, "Cd_ProducaoProduto")
        Comando.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        Comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Int, 10, "Ic_Sincronizado")
        ' Qt_Unidade is the only decimal column. The other five are bound as Int.
        Comando.Parameters.Add("@Qt_Unidade", SqlDbType.Decimal, 15, "Qt_Unidade")
        Return Comando
    End Function
    ''' <summary>
    ''' Declares the same six parameters, in the same order, as the insert command, so _alterar can
    ''' fill this command with code identical to _incluir.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim Comando As Data.SqlClient.SqlCommand
        Dim SQL As String
        SQL = ItemProduzidoDALSQL._consultarSQLUpdate
        Comando = New Data.SqlClient.SqlCommand(SQL, CType(conexao, Data.SqlClient.SqlConnection))
        Comando.Parameters.Add("@Cd_Kardex", SqlDbType.Int, 10, "Cd_Kardex")
        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@Cd_ProducaoProduto", SqlDbType.Int, 10, "Cd_ProducaoProduto")
        Comando.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        Comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Int, 10, "Ic_Sincronizado")
        Comando.Parameters.Add("@Qt_Unidade", SqlDbType.Decimal, 15, "Qt_Unidade")
        Return Comando
    End Function
    ''' <summary>
    ''' Declares only the three key parameters, which _excluir then fills. The key arguments
    ''' themselves are not read here.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Data.Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdProducaoProduto As Integer, ByRef CdProduto As Integer) As Data.Common.DbCommand
        Dim Comando As Data.SqlClient.SqlCommand
        Dim SQL As String
        SQL = ItemProduzidoDALSQL._consultarSQLDelete
        Comando = New Data.SqlClient.SqlCommand(SQL, CType(conexao, Data.SqlClient.SqlConnection))
        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@Cd_ProducaoProduto", SqlDbType.Int, 10, "Cd_ProducaoProduto")
        Comando.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        Return Comando
    End Function

End Class
