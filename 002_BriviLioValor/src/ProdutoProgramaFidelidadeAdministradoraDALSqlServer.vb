' Runs the SQL Server reads and writes for rows keyed by CdPessoaUsuaria, CdProduto and
' CdProgramaFidelidadeAdministradora, which also carry a Ds_ModalidadeProduto description. Each
' method gets its SQL text from ProdutoProgramaFidelidadeAdministradoraDALSQL and builds a
' SqlCommand on the connection held by the BancoDeDados passed in. It then binds the parameters
' and executes the command. The read methods add a filter parameter only for a nonzero code. The
' write methods take a command from a private factory with its parameters already declared, and
' then fill in the values. Every SqlException is rethrown as an ExecuteSqlException, and the code
' here never opens or closes the connection.
Imports System.Data.SqlClient

''' <summary>
''' The interface members are implemented as Private methods, so callers can reach them only through
''' an IProdutoProgramaFidelidadeAdministradoraDAL reference.
''' </summary>
Public Class ProdutoProgramaFidelidadeAdministradoraDALSqlServer
    Implements IProdutoProgramaFidelidadeAdministradoraDAL

    ''' <summary>
    ''' Returns an open reader over the rows that match whichever codes are nonzero. An Optional
    ''' Int32 defaulting to Nothing becomes 0, so an omitted argument and an explicit 0 behave the
    ''' same. The caller owns the reader and must close it, because SqlClient allows only one open
    ''' reader per connection unless multiple active result sets are enabled.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdPessoaUsuaria As Int32 = Nothing, Optional CdProduto As Int32 = Nothing, Optional CdProgramaFidelidadeAdministradora As Int32 = Nothing) As Common.DbDataReader Implements IProdutoProgramaFidelidadeAdministradoraDAL._consultar

        'Define a query a ser executada no banco de dados
        Dim SQL As String = ProdutoProgramaFidelidadeAdministradoraDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdProduto, CdProgramaFidelidadeAdministradora)

        'Cria um objeto Command com o SQL e a conexão
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        'Atribuir valor aos parametros SQL
        'Where CdPessoaUsuaria = @CdPessoaUsuaria
        If CdPessoaUsuaria <> Nothing Then
            ' For an Int32, <> Nothing means <> 0, so this parameter is added only for a nonzero
            ' code: CdProduto = 0, for example, leaves @CdProduto out. The same three values go to
            ' the SQL builder, so its placeholders must match the parameters added here or
            ' execution fails.
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        'Where CdProduto = @CdProduto
        If CdProduto <> Nothing Then
            With Comando
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If
        'Where CdProgramaFidelidadeAdministradora = @CdProgramaFidelidadeAdministradora
        If CdProgramaFidelidadeAdministradora <> Nothing Then
            With Comando
                .Parameters.Add("@CdProgramaFidelidadeAdministradora", SqlDbType.Int)
                .Parameters("@CdProgramaFidelidadeAdministradora").Value = CdProgramaFidelidadeAdministradora
            End With
        End If

        Try
            Dim Reader As SqlDataReader = Comando.ExecuteReader

            Return Reader
        Catch ex As SqlException
            ' Rethrows with the command text and parameter values merged into the message, and
            ' keeps the SqlException as the inner exception.
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Uses the same nonzero-only binding as _consultar, but with all three codes required by the
    ''' signature and a different SQL text; a 0 code still drops its parameter. The returned reader
    ''' stays open and belongs to the caller.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdProduto As Int32, ByRef CdProgramaFidelidadeAdministradora As Int32) As Common.DbDataReader Implements IProdutoProgramaFidelidadeAdministradoraDAL._obter

        'Define a query a ser executada no banco de dados
        Dim SQL As String = ProdutoProgramaFidelidadeAdministradoraDALSQL._obterSQLSelect(CdPessoaUsuaria, CdProduto, CdProgramaFidelidadeAdministradora)

        'Cria um objeto Command com o SQL e a conexão
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        'Atribuir valor aos parametros SQL
        'Where CdPessoaUsuaria = @CdPessoaUsuaria
        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        'Where CdProduto = @CdProduto
        If CdProduto <> Nothing Then
            With Comando
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If
        'Where CdProgramaFidelidadeAdministradora = @CdProgramaFidelidadeAdministradora
        If CdProgramaFidelidadeAdministradora <> Nothing Then
            With Comando
                .Parameters.Add("@CdProgramaFidelidadeAdministradora", SqlDbType.Int)
                .Parameters("@CdProgramaFidelidadeAdministradora").Value = CdProgramaFidelidadeAdministradora
            End With
        End If

        Try

            Return Comando.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Builds the insert command with its parameters declared but not yet valued; _incluir fills
    ''' them by name. Each parameter records its source column. The size 10 is ignored for
    ''' fixed-size Int parameters, while 50 caps the VarChar length.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand

        'Define a query a ser executada no banco de dados
        Dim SQL As String = ProdutoProgramaFidelidadeAdministradoraDALSQL._consultarSQLInsert()

        'Cria um objeto Command com o SQL e a conexão
        Dim Comando As SqlCommand = New SqlCommand(SQL, conexao)

        'Adicionar valores aos Parametros
        'Cd_PessoaUsuaria, Cd_Produto, Cd_ProgramaFidelidadeAdministradora, Ds_ModalidadeProduto
        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        Comando.Parameters.Add("@Cd_ProgramaFidelidadeAdministradora", SqlDbType.Int, 10, "Cd_ProgramaFidelidadeAdministradora")
        Comando.Parameters.Add("@Ds_ModalidadeProduto", SqlDbType.VarChar, 50, "Ds_ModalidadeProduto")

        Return Comando

    End Function

    ''' <summary>
    ''' Declares the same parameter set as the insert command, but over the update text. _alterar
    ''' assigns the values by these exact names, so renaming one here breaks that lookup.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand

        'Define a query a ser executada no banco de dados
        Dim SQL As String = ProdutoProgramaFidelidadeAdministradoraDALSQL._consultarSQLUpdate()

        'Cria um objeto Command com o SQL e a conexão
        Dim Comando As SqlCommand = New SqlCommand(SQL, conexao)

        'Adicionar valores aos Parametros
        'Cd_PessoaUsuaria, Cd_Produto, Cd_ProgramaFidelidadeAdministradora, Ds_ModalidadeProduto
        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        Comando.Parameters.Add("@Cd_ProgramaFidelidadeAdministradora", SqlDbType.Int, 10, "Cd_ProgramaFidelidadeAdministradora")
        Comando.Parameters.Add("@Ds_ModalidadeProduto", SqlDbType.VarChar, 50, "Ds_ModalidadeProduto")

        Return Comando

    End Function

    ''' <summary>
    ''' Declares only the three key parameters for the delete text. Their values are assigned by
    ''' _excluir after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdPessoaUsuaria As Int32, ByRef CdProduto As Int32, ByRef CdProgramaFidelidadeAdministradora As Int32) As Common.DbCommand

        'Define a query a ser executada no banco de dados
        Dim SQL As String = ProdutoProgramaFidelidadeAdministradoraDALSQL._consultarSQLDelete()

        'Cria um objeto Command com o SQL e a conexão
        Dim Comando As SqlCommand = New SqlCommand(SQL, conexao)

        'Adicionar valores aos Parametros
        'Cd_PessoaUsuaria, Cd_Produto, Cd_ProgramaFidelidadeAdministradora
        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        Comando.Parameters.Add("@Cd_ProgramaFidelidadeAdministradora", SqlDbType.Int, 10, "Cd_ProgramaFidelidadeAdministradora")

        Return Comando

    End Function

    ''' <summary>
    ''' Inserts one row from the BO. A zero code is sent as SQL NULL, but a Nothing description is
    ''' sent as an empty string rather than NULL. For example, CdProduto = 0 with
    ''' DsModalidadeProduto = Nothing inserts NULL and ''.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ProdutoProgramaFidelidadeAdministradoraBO As ProdutoProgramaFidelidadeAdministradoraBO) Implements IProdutoProgramaFidelidadeAdministradoraDAL._incluir

        Dim Comando As Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With ProdutoProgramaFidelidadeAdministradoraBO
            If (.CdPessoaUsuaria <> Nothing) Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If (.CdProduto <> Nothing) Then
                Comando.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                Comando.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If
            If (.CdProgramaFidelidadeAdministradora <> Nothing) Then
                Comando.Parameters("@Cd_ProgramaFidelidadeAdministradora").Value = .CdProgramaFidelidadeAdministradora
            Else
                Comando.Parameters("@Cd_ProgramaFidelidadeAdministradora").Value = Convert.DBNull
            End If
            If (.DsModalidadeProduto IsNot Nothing) Then
                Comando.Parameters("@Ds_ModalidadeProduto").Value = .DsModalidadeProduto
            Else
                Comando.Parameters("@Ds_ModalidadeProduto").Value = String.Empty
            End If
        End With

        ' The affected-row count from ExecuteNonQuery is discarded, so an insert that touches no
        ' rows raises nothing here.
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Updates with the same value mapping as _incluir: zero codes become NULL and a missing
    ''' description becomes an empty string. Which rows change depends on the update text.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ProdutoProgramaFidelidadeAdministradoraBO As ProdutoProgramaFidelidadeAdministradoraBO) Implements IProdutoProgramaFidelidadeAdministradoraDAL._alterar

        Dim Comando As Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With ProdutoProgramaFidelidadeAdministradoraBO
            If (.CdPessoaUsuaria <> Nothing) Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If (.CdProduto <> Nothing) Then
                Comando.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                Comando.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If
            If (.CdProgramaFidelidadeAdministradora <> Nothing) Then
                Comando.Parameters("@Cd_ProgramaFidelidadeAdministradora").Value = .CdProgramaFidelidadeAdministradora
            Else
                Comando.Parameters("@Cd_ProgramaFidelidadeAdministradora").Value = Convert.DBNull
            End If
            If (.DsModalidadeProduto IsNot Nothing) Then
                Comando.Parameters("@Ds_ModalidadeProduto").Value = .DsModalidadeProduto
            Else
                Comando.Parameters("@Ds_ModalidadeProduto").Value = String.Empty
            End If
        End With

        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Deletes by the three codes, which are assigned without the nonzero check used elsewhere, so
    ''' a 0 is sent as 0 rather than as NULL or omitted.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdProduto As Int32, ByRef CdProgramaFidelidadeAdministradora As Int32) Implements IProdutoProgramaFidelidadeAdministradoraDAL._excluir

        Dim Comando As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdProduto, CdProgramaFidelidadeAdministradora)

        With Comando
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@Cd_Produto").Value = CdProduto
            .Parameters("@Cd_ProgramaFidelidadeAdministradora").Value = CdProgramaFidelidadeAdministradora
        End With

        Try
            ' The affected-row count is ignored, so deleting a row that does not exist completes
            ' without error.
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Reports whether the existence query yields a value, binding the nonzero codes the same way
    ''' as _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdProduto As Int32, ByRef CdProgramaFidelidadeAdministradora As Int32) As Boolean Implements IProdutoProgramaFidelidadeAdministradoraDAL._existe

        'Define a query a ser executada no banco de dados
        Dim SQL As String = ProdutoProgramaFidelidadeAdministradoraDALSQL._existeSQLSelect(CdPessoaUsuaria, CdProduto, CdProgramaFidelidadeAdministradora)

        'Cria um objeto Command com o SQL e a conexão
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        'Atribuir valor aos parametros SQL
        'Where CdPessoaUsuaria = @CdPessoaUsuaria
        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        'Where CdProduto = @CdProduto
        If CdProduto <> Nothing Then
            With Comando
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If
        'Where CdProgramaFidelidadeAdministradora = @CdProgramaFidelidadeAdministradora
        If CdProgramaFidelidadeAdministradora <> Nothing Then
            With Comando
                .Parameters.Add("@CdProgramaFidelidadeAdministradora", SqlDbType.Int)
                .Parameters("@CdProgramaFidelidadeAdministradora").Value = CdProgramaFidelidadeAdministradora
            End With
        End If

        Try

            ' ExecuteScalar returns the first column of the first row, or Nothing when no row
            ' comes back. The implicit conversion then turns a non-null value into its text.
            Dim existe As String = Comando.ExecuteScalar
            ' In Visual Basic, Nothing compares equal to String.Empty, so both the no-row case and
            ' an empty value give False; any other text, such as "1", gives True.
            If Not existe = String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the single value of the identifier query, converted implicitly to Int32 on return;
    ''' no parameters are bound.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements IProdutoProgramaFidelidadeAdministradoraDAL._consultarIdentificador

        'Define a query a ser executada no banco de dados
        Dim SQL As String = ProdutoProgramaFidelidadeAdministradoraDALSQL._consultarSQLSelectIdentificador()

        'Cria um objeto Command com o SQL e a conexão
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        Try
            Return Comando.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the checksum value for the given codes, using the same nonzero-only parameter
    ''' binding as the other reads.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdProduto As Int32, ByRef CdProgramaFidelidadeAdministradora As Int32) As Int32 Implements IProdutoProgramaFidelidadeAdministradoraDAL._obterNoCheckSum

        'Define a query a ser executada no banco de dados
        Dim SQL As String = ProdutoProgramaFidelidadeAdministradoraDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdProduto, CdProgramaFidelidadeAdministradora)

        'Cria um objeto Command com o SQL e a conexão
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        'Atribuir valor aos parametros SQL
        'Where CdPessoaUsuaria = @CdPessoaUsuaria
        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        'Where CdProduto = @CdProduto
        If CdProduto <> Nothing Then
            With Comando
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If
        'Where CdProgramaFidelidadeAdministradora = @CdProgramaFidelidadeAdministradora
        If CdProgramaFidelidadeAdministradora <> Nothing Then
            With Comando
                .Parameters.Add("@CdProgramaFidelidadeAdministradora", SqlDbType.Int)
                .Parameters("@CdProgramaFidelidadeAdministradora").Value = CdProgramaFidelidadeAdministradora
            End With
        End If

        Try
            ' A database NULL is mapped to Nothing, which the Int32 return type turns into 0, so
            ' the caller cannot tell a NULL checksum from a checksum of 0.
            If IsDBNull(Comando.ExecuteScalar) Then
                Return Nothing
            Else
                Return Comando.ExecuteScalar
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

End Class
