' Implements the IProdutoImportacaoVendaECFDAL contract for SQL Server, running each command on
' the connection held by the passed BancoDeDados. The read methods get their SQL text from
' ProdutoImportacaoVendaECFDALSQL and bind only the filters whose values are non-zero or
' non-empty. Insert and update copy the six fields of a ProdutoImportacaoVendaECFBO into
' parameters declared by the private command builders at the end of the class, and delete reuses a
' builder in the same way. Every SqlException is rethrown as ExecuteSqlException, carrying text
' that merges the command with its parameters. The data readers are returned still open, so the
' caller owns them and must close them.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports System.Data.Common

''' <summary>
''' Each public operation reaches callers only through the interface, because every member here is
''' Private and is exposed through its Implements clause.
''' </summary>
Public Class ProdutoImportacaoVendaECFDALSqlServer
    Implements IProdutoImportacaoVendaECFDAL

    ''' <summary>
    ''' Each filter is optional, and its default (0 or the empty string) means "do not filter on
    ''' this". The SQL builder receives the same three values, so its text must reference a
    ''' placeholder only when the matching value here is non-default. If it referenced one that is
    ''' not bound below, execution would fail with an undeclared variable.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProdutoVendaECF As String = "", Optional ByVal CdTipoImportacaoVendaECF As Integer = 0) As System.Data.Common.DbDataReader Implements IProdutoImportacaoVendaECFDAL._consultar
        Dim SQL As String = ProdutoImportacaoVendaECFDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdProdutoVendaECF, CdTipoImportacaoVendaECF)

        Dim Comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' VB string comparison treats Nothing as equal to the empty string, so a Nothing code also
        ' skips the filter instead of binding a null.
        If CdProdutoVendaECF <> String.Empty Then
            With Comando
                ' No size is given, so SqlClient sizes the VarChar from the value it is assigned.
                .Parameters.Add("@CdProdutoVendaECF", SqlDbType.VarChar)
                .Parameters("@CdProdutoVendaECF").Value = CdProdutoVendaECF
            End With
        End If

        If CdTipoImportacaoVendaECF <> 0 Then
            With Comando
                .Parameters.Add("@CdTipoImportacaoVendaECF", SqlDbType.Int)
                .Parameters("@CdTipoImportacaoVendaECF").Value = CdTipoImportacaoVendaECF
            End With
        End If

        Try
            Dim DataReader As System.Data.SqlClient.SqlDataReader
            ' The reader is handed back unread, and the command is left undisposed. The rows can
            ' only be read while BDados.Conexao stays open.
            DataReader = Comando.ExecuteReader()

            Return DataReader
        Catch ex As System.Data.SqlClient.SqlException
            ' MergeSqlEParametro combines the command and the original exception into the new
            ' message, and the SqlException is kept as the inner exception for diagnosis.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Follows the same build-bind-execute path as _consultar, but with SQL from _obterSQLSelect
    ''' and all three keys required by the signature. A zero or empty key is still left unbound, so
    ''' the SQL builder must agree on the same rule.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProdutoVendaECF As String, ByRef CdTipoImportacaoVendaECF As Integer) As System.Data.Common.DbDataReader Implements IProdutoImportacaoVendaECFDAL._obter
        Dim SQL As String = ProdutoImportacaoVendaECFDALSQL._obterSQLSelect(CdPessoaUsuaria, CdProdutoVendaECF, CdTipoImportacaoVendaECF)

        Dim Comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProdutoVendaECF <> String.Empty Then
            With Comando
                .Parameters.Add("@CdProdutoVendaECF", SqlDbType.VarChar)
                .Parameters("@CdProdutoVendaECF").Value = CdProdutoVendaECF
            End With
        End If

        If CdTipoImportacaoVendaECF <> 0 Then
            With Comando
                .Parameters.Add("@CdTipoImportacaoVendaECF", SqlDbType.Int)
                .Parameters("@CdTipoImportacaoVendaECF").Value = CdTipoImportacaoVendaECF
            End With
        End If

        Try
            Dim DataReader As System.Data.SqlClient.SqlDataReader
            DataReader = Comando.ExecuteReader()

            Return DataReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one row from the business object using the command from _consultarComandoIncluir.
    ''' That command already declares all six parameters, so this method only assigns their values.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ProdutoImportacaoVendaECFBO As ProdutoImportacaoVendaECFBO) Implements IProdutoImportacaoVendaECFDAL._incluir
        Dim Comando As DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With ProdutoImportacaoVendaECFBO
            ' Zero is treated as "no code" and stored as NULL. A real code of 0 therefore cannot
            ' be saved through this path.
            If .CdPessoaUsuaria <> 0 Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdProduto <> 0 Then
                Comando.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                Comando.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If
            ' Unlike the query filters, only Nothing becomes NULL here. An empty string is stored
            ' as an empty string.
            If Not .CdProdutoVendaECF Is Nothing Then
                Comando.Parameters("@Cd_ProdutoVendaECF").Value = .CdProdutoVendaECF
            Else
                Comando.Parameters("@Cd_ProdutoVendaECF").Value = Convert.DBNull
            End If
            If .CdTipoImportacaoVendaECF <> 0 Then
                Comando.Parameters("@Cd_TipoImportacaoVendaECF").Value = .CdTipoImportacaoVendaECF
            Else
                Comando.Parameters("@Cd_TipoImportacaoVendaECF").Value = Convert.DBNull
            End If
            ' Only a DBNull.Value held in the property turns into NULL. Any other value, including
            ' False or zero, is sent as it is.
            If Not IsDBNull(.IcSincronizado) Then
                Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.TxConversao) Then
                Comando.Parameters("@Tx_Conversao").Value = .TxConversao
            Else
                Comando.Parameters("@Tx_Conversao").Value = Convert.DBNull
            End If
        End With
        ' The insert runs on whatever transaction state BDados.Conexao already has, because no
        ' transaction is attached here.
        Try
            Comando.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors _incluir with the same zero/Nothing/DBNull-to-NULL rules, but uses the update
    ''' command. Which of the six bound values act as the row key is decided by the SQL from
    ''' _consultarSQLUpdate.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ProdutoImportacaoVendaECFBO As ProdutoImportacaoVendaECFBO) Implements IProdutoImportacaoVendaECFDAL._alterar
        Dim Comando As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With ProdutoImportacaoVendaECFBO
            If .CdPessoaUsuaria <> 0 Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdProduto <> 0 Then
                Comando.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                Comando.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If
            If Not .CdProdutoVendaECF Is Nothing Then
                Comando.Parameters("@Cd_ProdutoVendaECF").Value = .CdProdutoVendaECF
            Else
                Comando.Parameters("@Cd_ProdutoVendaECF").Value = Convert.DBNull
            End If
            If .CdTipoImportacaoVendaECF <> 0 Then
                Comando.Parameters("@Cd_TipoImportacaoVendaECF").Value = .CdTipoImportacaoVendaECF
            Else
                Comando.Parameters("@Cd_TipoImportacaoVendaECF").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.TxConversao) Then
                Comando.Parameters("@Tx_Conversao").Value = .TxConversao
            Else
                Comando.Parameters("@Tx_Conversao").Value = Convert.DBNull
            End If
        End With
        Try
            Comando.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by the three key values. These are bound directly with no conversion to NULL, so a
    ''' zero code is sent as 0 rather than NULL, unlike the insert path.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProdutoVendaECF As String, ByRef CdTipoImportacaoVendaECF As Integer) Implements IProdutoImportacaoVendaECFDAL._excluir
        With BDados
            ' The builder receives the keys but only declares the three parameters, which is why
            ' their values are assigned on the following lines.
            Dim Comando As System.Data.Common.DbCommand = _consultarComandoExcluir(.Conexao, CdPessoaUsuaria, CdProdutoVendaECF, CdTipoImportacaoVendaECF)
            Comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            Comando.Parameters("@Cd_ProdutoVendaECF").Value = CdProdutoVendaECF
            Comando.Parameters("@Cd_TipoImportacaoVendaECF").Value = CdTipoImportacaoVendaECF
            Try
                Comando.ExecuteNonQuery()
            Catch ex As System.Data.SqlClient.SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Reports whether the SELECT from _existeSQLSelect returns anything. As in _consultar, only
    ''' non-default filters are bound.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProdutoVendaECF As String, ByRef CdTipoImportacaoVendaECF As Integer) As Boolean Implements IProdutoImportacaoVendaECFDAL._existe
        Dim SQL As String = ProdutoImportacaoVendaECFDALSQL._existeSQLSelect(CdPessoaUsuaria, CdProdutoVendaECF, CdTipoImportacaoVendaECF)

        Dim Comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        Dim _Result As String

        If CdPessoaUsuaria <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProdutoVendaECF <> String.Empty Then
            With Comando
                .Parameters.Add("@CdProdutoVendaECF", SqlDbType.VarChar)
                .Parameters("@CdProdutoVendaECF").Value = CdProdutoVendaECF
            End With
        End If

        If CdTipoImportacaoVendaECF <> 0 Then
            With Comando
                .Parameters.Add("@CdTipoImportacaoVendaECF", SqlDbType.Int)
                .Parameters("@CdTipoImportacaoVendaECF").Value = CdTipoImportacaoVendaECF
            End With
        End If

        Try
            ' ExecuteScalar returns the first column of the first row, or Nothing when there are
            ' no rows. CStr(Nothing) gives the empty string, so no rows yields False. A row whose
            ' first value is 5 becomes "5" and yields True, while a row whose first value is an
            ' empty string still yields False.
            _Result = CStr(Comando.ExecuteScalar())

            If Not _Result = String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs a parameterless scalar query and converts the result to Integer. When the query returns
    ''' no rows, ExecuteScalar gives Nothing and CInt turns that into 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IProdutoImportacaoVendaECFDAL._consultarIdentificador
        Dim SQL As String = ProdutoImportacaoVendaECFDALSQL._consultarSQLSelectIdentificador()

        Dim Comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        Try
            Return CInt(Comando.ExecuteScalar())
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an integer from the scalar query built by _obterNoCheckSumSQLSelect, binding filters
    ''' under the same non-default rule as the other reads.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProdutoVendaECF As String, ByRef CdTipoImportacaoVendaECF As Integer) As Integer Implements IProdutoImportacaoVendaECFDAL._obterNoCheckSum
        Dim SQL As String = ProdutoImportacaoVendaECFDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdProdutoVendaECF, CdTipoImportacaoVendaECF)

        Dim Comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProdutoVendaECF <> String.Empty Then
            With Comando
                .Parameters.Add("@CdProdutoVendaECF", SqlDbType.VarChar)
                .Parameters("@CdProdutoVendaECF").Value = CdProdutoVendaECF
            End With
        End If

        If CdTipoImportacaoVendaECF <> 0 Then
            With Comando
                .Parameters.Add("@CdTipoImportacaoVendaECF", SqlDbType.Int)
                .Parameters("@CdTipoImportacaoVendaECF").Value = CdTipoImportacaoVendaECF
            End With
        End If

        Try
            ' The command is executed twice, once to test for DBNull and once more to convert. The
            ' returned value therefore comes from the second round trip. A NULL result returns 0.
            ' No rows gives Nothing, which fails the DBNull test and then becomes 0 through CInt.
            If (IsDBNull(Comando.ExecuteScalar())) Then
                Return 0
            Else
                Return CInt(Comando.ExecuteScalar())
            End If
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Runs a fixed, parameterless query from ProdutoImportacaoVendaECFDALSQL and returns its
    ''' reader open, with the same ownership rule as _consultar.
    ''' </summary>
    Private Function _consultarMFDItensCadastradosSemCorrespondenteNoProdutoImportacaoVendaECF(ByRef BDados As BancoDeDados) As DbDataReader Implements IProdutoImportacaoVendaECFDAL._consultarMFDItensCadastradosSemCorrespondenteNoProdutoImportacaoVendaECF
        Dim SQL As String = ProdutoImportacaoVendaECFDALSQL._consultarMFDItensCadastradosSemCorrespondenteNoProdutoImportacaoVendaECFSQLSelect()

        Dim Comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        Try
            Dim DataReader As System.Data.SqlClient.SqlDataReader
            DataReader = Comando.ExecuteReader()

            Return DataReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Builds the insert command with all six parameters declared up front, so _incluir can assign
    ''' them by name. The names must match the placeholders in _consultarSQLInsert. The last
    ''' argument of each Add is the source column name, which only matters if the command is used by
    ''' a data adapter.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim SQL As String = ProdutoImportacaoVendaECFDALSQL._consultarSQLInsert()

        Dim Comando As New SqlClient.SqlCommand(SQL, conexao)

        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        Comando.Parameters.Add("@Cd_ProdutoVendaECF", SqlDbType.VarChar, 50, "Cd_ProdutoVendaECF")
        Comando.Parameters.Add("@Cd_TipoImportacaoVendaECF", SqlDbType.Int, 10, "Cd_TipoImportacaoVendaECF")
        Comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        ' The decimal parameter sets no precision or scale, so SqlClient derives them from the
        ' assigned value.
        Comando.Parameters.Add("@Tx_Conversao", SqlDbType.Decimal, 15, "Tx_Conversao")

        Return Comando
    End Function
    ''' <summary>
    ''' Declares the same six parameters as the insert builder, so _alterar can fill them with the
    ''' identical code. The update SQL must use exactly these placeholder names.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim SQL As String = ProdutoImportacaoVendaECFDALSQL._consultarSQLUpdate()

        Dim Comando As New SqlClient.SqlCommand(SQL, conexao)

        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        Comando.Parameters.Add("@Cd_ProdutoVendaECF", SqlDbType.VarChar, 50, "Cd_ProdutoVendaECF")
        Comando.Parameters.Add("@Cd_TipoImportacaoVendaECF", SqlDbType.Int, 10, "Cd_TipoImportacaoVendaECF")
        Comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Comando.Parameters.Add("@Tx_Conversao", SqlDbType.Decimal, 15, "Tx_Conversao")

        Return Comando
    End Function
    ''' <summary>
    ''' Declares only the three key parameters that _excluir fills. The key arguments it receives
    ''' are not used in building the command.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdProdutoVendaECF As String, ByRef CdTipoImportacaoVendaECF As Integer) As System.Data.Common.DbCommand
        Dim SQL As String = ProdutoImportacaoVendaECFDALSQL._consultarSQLDelete()

        Dim Comando As New SqlClient.SqlCommand(SQL, conexao)

        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@Cd_ProdutoVendaECF", SqlDbType.VarChar, 50, "Cd_ProdutoVendaECF")
        Comando.Parameters.Add("@Cd_TipoImportacaoVendaECF", SqlDbType.Int, 10, "Cd_TipoImportacaoVendaECF")

        Return Comando
    End Function
End Class
