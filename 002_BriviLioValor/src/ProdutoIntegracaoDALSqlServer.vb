' Reads and writes product-integration rows in SQL Server, keyed by a user-person code and a
' product code. Every operation gets its SQL text from ProdutoIntegracaoDALSQL and runs a
' SqlCommand on the connection held by BDados. Query methods pass the same key values to the text
' builder and to parameter binding. Write methods take a command from a private factory that
' declares every parameter, then fill in the values. A SqlException is rethrown as
' ExecuteSqlException, whose message combines the command's SQL and parameters with the error.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Data.SqlClient

''' <summary>
''' Each interface member is implemented privately, so callers reach these methods only through an
''' IProdutoIntegracaoDAL reference.
''' </summary>
Public Class ProdutoIntegracaoDALSqlServer
    Implements IProdutoIntegracaoDAL

#Region " Métodos públicos "


    Private Function _consultar(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0) As System.Data.Common.DbDataReader Implements IProdutoIntegracaoDAL._consultar
        Dim sqlTexto As String = ProdutoIntegracaoDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdProduto)
        Dim sqlComando As New SqlClient.SqlCommand(sqlTexto, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With sqlComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProduto <> 0 Then
            With sqlComando
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        ' The wrapped exception keeps the original SqlException as its inner exception, so the
        ' server error number is not lost.
        Try
            Return sqlComando.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Both keys are required arguments, yet a zero key is still left unbound, exactly as in
    ''' _consultar. The SQL text from _obterSQLSelect has to agree on which keys are present.
    ''' </summary>
    Private Function _obter(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As System.Data.Common.DbDataReader Implements IProdutoIntegracaoDAL._obter
        Dim sqlTexto As String = ProdutoIntegracaoDALSQL._obterSQLSelect(CdPessoaUsuaria, CdProduto)
        Dim sqlComando As New SqlClient.SqlCommand(sqlTexto, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With sqlComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProduto <> 0 Then
            With sqlComando
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        Try
            Return sqlComando.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Sub _incluir(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef ProdutoIntegracaoBO As ProdutoIntegracaoBO) Implements IProdutoIntegracaoDAL._incluir
        Dim sqlComando As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With ProdutoIntegracaoBO
            If .CdPessoaUsuaria <> 0 Then
                sqlComando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                sqlComando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdProduto <> 0 Then
                sqlComando.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                sqlComando.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If

            ' A DBNull value is passed on as Convert.DBNull, so the column receives SQL NULL.
            If Not IsDBNull(.CdProdutoIntegracao) Then
                sqlComando.Parameters("@Cd_ProdutoIntegracao").Value = .CdProdutoIntegracao
            Else
                sqlComando.Parameters("@Cd_ProdutoIntegracao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                sqlComando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                sqlComando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
        End With

        Try
            sqlComando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The binding rules match _incluir exactly: zero codes become NULL and DBNull passes through.
    ''' All four parameters are always set, because the command from _consultarComandoAtualizar
    ''' declares all four and each needs a value.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef ProdutoIntegracaoBO As ProdutoIntegracaoBO) Implements IProdutoIntegracaoDAL._alterar
        Dim sqlComando As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With ProdutoIntegracaoBO
            If .CdPessoaUsuaria <> 0 Then
                sqlComando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                sqlComando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdProduto <> 0 Then
                sqlComando.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                sqlComando.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If

            If Not IsDBNull(.CdProdutoIntegracao) Then
                sqlComando.Parameters("@Cd_ProdutoIntegracao").Value = .CdProdutoIntegracao
            Else
                sqlComando.Parameters("@Cd_ProdutoIntegracao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                sqlComando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                sqlComando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
        End With

        Try
            sqlComando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Unlike insert and update, the keys are bound even when zero, so a zero code matches a stored
    ''' 0, not NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) Implements IProdutoIntegracaoDAL._excluir
        Dim sqlComando As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdProduto)

        sqlComando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        sqlComando.Parameters("@Cd_Produto").Value = CdProduto

        Try
            sqlComando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' ExecuteScalar returns the first column of the first row, or Nothing when no row matches.
    ''' CStr(Nothing) gives an empty string, so no match returns False. A row whose first column is,
    ''' for example, 1 becomes "1" and returns True.
    ''' </summary>
    Private Function _existe(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Boolean Implements IProdutoIntegracaoDAL._existe
        Dim sqlTexto As String = ProdutoIntegracaoDALSQL._existeSQLSelect(CdPessoaUsuaria, CdProduto)
        Dim sqlComando As New SqlClient.SqlCommand(sqlTexto, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With sqlComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProduto <> 0 Then
            With sqlComando
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        Dim achou As String

        Try
            achou = CStr(sqlComando.ExecuteScalar())
            ' A matching row whose first column is an empty string is also reported as not found.
            If achou <> String.Empty Then
                Return True
            End If
            Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region " Métodos privados "

    ''' <summary>
    ''' The parameters are declared without values. _incluir fills them by name, so any name change
    ''' must be made here, there, and in the INSERT text together. The last argument to Add maps
    ''' each parameter to a source column of the same name.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim sqlTexto As String = ProdutoIntegracaoDALSQL._consultarSQLInsert()
        Dim sqlCmd As New SqlCommand(sqlTexto, conexao)

        sqlCmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        sqlCmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        sqlCmd.Parameters.Add("@Cd_ProdutoIntegracao", SqlDbType.Int, 10, "Cd_ProdutoIntegracao")
        sqlCmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return sqlCmd
    End Function

    ''' <summary>
    ''' This declares the same four parameters as the insert factory, so _alterar can share its
    ''' binding code.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim sqlTexto As String = ProdutoIntegracaoDALSQL._consultarSQLUpdate()
        Dim sqlCmd As New SqlCommand(sqlTexto, conexao)

        sqlCmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        sqlCmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        sqlCmd.Parameters.Add("@Cd_ProdutoIntegracao", SqlDbType.Int, 10, "Cd_ProdutoIntegracao")
        sqlCmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return sqlCmd
    End Function

    ''' <summary>
    ''' Only the two key parameters are declared, and _excluir assigns their values after this
    ''' returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As DbCommand
        Dim sqlTexto As String = ProdutoIntegracaoDALSQL._consultarSQLDelete()
        Dim sqlCmd As New SqlCommand(sqlTexto, conexao)

        sqlCmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        sqlCmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")

        Return sqlCmd
    End Function

    ''' <summary>
    ''' The command reads a single integer from _consultarSQLSelectIdentificador. CInt(Nothing) is
    ''' 0, so an empty result returns 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados) As Integer Implements IProdutoIntegracaoDAL._consultarIdentificador
        Dim sqlTexto As String = ProdutoIntegracaoDALSQL._consultarSQLSelectIdentificador()
        Dim sqlComando As New SqlClient.SqlCommand(sqlTexto, BDados.Conexao)

        Try
            Return CInt(sqlComando.ExecuteScalar())
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Keys are bound under the same zero-means-absent rule as the other queries. The result is an
    ''' integer, with 0 standing for both a NULL value and no row.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Integer Implements IProdutoIntegracaoDAL._obterNoCheckSum
        Dim sqlTexto As String = ProdutoIntegracaoDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdProduto)
        Dim sqlComando As New SqlClient.SqlCommand(sqlTexto, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With sqlComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProduto <> 0 Then
            With sqlComando
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        Try
            ' The query runs once to test for NULL and again to read the value, so it hits the
            ' database twice. When no row exists, ExecuteScalar returns Nothing instead of DBNull,
            ' and the second call's CInt(Nothing) also yields 0.
            If IsDBNull(sqlComando.ExecuteScalar()) Then
                Return 0
            End If

            Return CInt(sqlComando.ExecuteScalar())
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

End Class
