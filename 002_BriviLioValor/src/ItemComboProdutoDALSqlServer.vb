' Reads and writes item-combo-product rows on SQL Server through ADO.NET commands whose SQL text
' comes from ItemComboProdutoDALSQL, keyed by the three integers CdComboProduto, CdPessoaUsuaria
' and CdProduto. Each interface method takes the open connection from BancoDeDados and builds a
' command, either inline or through one of the private builders at the end of the class, which
' predeclare the parameters. It fills the parameters from its arguments or from an
' ItemComboProdutoBO and executes the command, returning a live reader, a scalar or nothing. Every
' executing method wraps a SqlException in ExecuteSqlException, with text merged from the command
' and the error by Conversor.ParaString.MergeSqlEParametro. A key of 0 means "not given": lookups
' leave it unbound and writes send it as NULL, except deletion, which sends it as it is.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports System.Data.Common
Imports System.Data

''' <summary>
''' SQL Server implementation of IItemComboProdutoDAL; it holds no fields, so all state lives in the
''' BancoDeDados connection passed to each call.
''' </summary>
Public Class ItemComboProdutoDALSqlServer
    Implements IItemComboProdutoDAL

    ''' <summary>
    ''' Returns an open SqlDataReader built on BDados.Conexao, so the caller owns the reader and
    ''' must close it before that connection can run another command.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdComboProduto As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0) As System.Data.Common.DbDataReader Implements IItemComboProdutoDAL._consultar
        Dim sql As String
        Dim cmd As SqlClient.SqlCommand
        ' The SQL text is built from the same three values that decide below which parameters get
        ' bound, so zero arguments yield a command with fewer parameters; for example (5, 0, 9)
        ' binds only @CdComboProduto and @CdProduto.
        sql = ItemComboProdutoDALSQL._consultarSQLSelect(CdComboProduto, CdPessoaUsuaria, CdProduto)
        cmd = new SqlClient.SqlCommand(sql, BDados.Conexao)
        
        ' Lookup parameters use the names without underscores (@CdComboProduto), unlike the write
        ' commands further down, which use @Cd_ComboProduto.
        If CdComboProduto <> 0 Then
        With cmd
             .Parameters.Add("@CdComboProduto", SqlDbType.Int)
             .Parameters("@CdComboProduto").Value = CdComboProduto
        End With
        End If
        If CdPessoaUsuaria <> 0 Then
        With cmd
             .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
             .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        End If
        If CdProduto <> 0 Then
        With cmd
             .Parameters.Add("@CdProduto", SqlDbType.Int)
             .Parameters("@CdProduto").Value = CdProduto
        End With
        End If
        ' Only SqlException gets the merged message with parameter values; any other exception is
        ' rethrown as it is.
        Try
            Dim dr As SqlDataReader
            dr = cmd.ExecuteReader
            Return dr
        Catch sqlE As SqlClient.SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, sqlE), sqlE)
        Catch ex As Exception
                Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same binding and reader ownership as _consultar, but the SQL text comes from
    ''' _obterSQLSelect, and a zero key is likewise left unbound rather than sent as NULL.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdComboProduto As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As System.Data.Common.DbDataReader Implements IItemComboProdutoDAL._obter
        Dim sql As String
        Dim cmd As SqlClient.SqlCommand
        sql = ItemComboProdutoDALSQL._obterSQLSelect(CdComboProduto, CdPessoaUsuaria, CdProduto)
        cmd = new SqlClient.SqlCommand(sql, BDados.Conexao)
        
        If CdComboProduto <> 0 Then
        With cmd
             .Parameters.Add("@CdComboProduto", SqlDbType.Int)
             .Parameters("@CdComboProduto").Value = CdComboProduto
        End With
        End If
        If CdPessoaUsuaria <> 0 Then
        With cmd
             .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
             .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        End If
        If CdProduto <> 0 Then
        With cmd
             .Parameters.Add("@CdProduto", SqlDbType.Int)
             .Parameters("@CdProduto").Value = CdProduto
        End With
        End If
        Try
            Dim dr As SqlDataReader
            dr = cmd.ExecuteReader
            Return dr
        Catch sqlE As SqlClient.SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, sqlE), sqlE)
        Catch ex As Exception
                Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one row from the business object, using the command prepared by
    ''' _consultarComandoIncluir, whose six parameter names must match the ones set here.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ItemComboProdutoBO As ItemComboProdutoBO) Implements IItemComboProdutoDAL._incluir
        Dim cmd As DbCommand
        cmd = _consultarComandoIncluir(BDados.Conexao)
        With ItemComboProdutoBO
            ' A key of 0 is stored as NULL, so an object whose CdProduto is 0 inserts a row with a
            ' NULL product code rather than 0.
            If .CdComboProduto <> 0 Then
                cmd.Parameters("@Cd_ComboProduto").Value = .CdComboProduto
            Else
                cmd.Parameters("@Cd_ComboProduto").Value = System.Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            If .CdProduto <> 0 Then
                cmd.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                cmd.Parameters("@Cd_Produto").Value = System.Convert.DBNull
            End If
            ' The three non-key values are tested with IsDBNull, so a DBNull held in the object is
            ' passed through as NULL and any other value is sent unchanged.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.QtUnidade) Then
                cmd.Parameters("@Qt_Unidade").Value = .QtUnidade
            Else
                cmd.Parameters("@Qt_Unidade").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.VlDesconto) Then
                cmd.Parameters("@Vl_Desconto").Value = .VlDesconto
            Else
                cmd.Parameters("@Vl_Desconto").Value = System.Convert.DBNull
            End If
        End With
        ' ExecuteNonQuery's affected-row count is discarded, so the caller gets no signal if
        ' nothing was inserted.
        Try
            cmd.ExecuteNonQuery()
        Catch sqlE As SqlClient.SqlException
                    Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, sqlE), sqlE)
        Catch ex As Exception
                Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Same parameter filling as _incluir, applied to the update command from
    ''' _consultarComandoAtualizar; which columns act as the row key depends on the SQL text from
    ''' _consultarSQLUpdate.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ItemComboProdutoBO As ItemComboProdutoBO) Implements IItemComboProdutoDAL._alterar
        Dim cmd As DbCommand
        ' The update command declares the same six parameters as the insert command, so the two
        ' fill blocks below and above must stay in step with their builders.
        cmd = _consultarComandoAtualizar(BDados.Conexao)
        With ItemComboProdutoBO
            If .CdComboProduto <> 0 Then
                cmd.Parameters("@Cd_ComboProduto").Value = .CdComboProduto
            Else
                cmd.Parameters("@Cd_ComboProduto").Value = System.Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            If .CdProduto <> 0 Then
                cmd.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                cmd.Parameters("@Cd_Produto").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.QtUnidade) Then
                cmd.Parameters("@Qt_Unidade").Value = .QtUnidade
            Else
                cmd.Parameters("@Qt_Unidade").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.VlDesconto) Then
                cmd.Parameters("@Vl_Desconto").Value = .VlDesconto
            Else
                cmd.Parameters("@Vl_Desconto").Value = System.Convert.DBNull
            End If
        End With
        Try
            cmd.ExecuteNonQuery()
        Catch sqlE As SqlClient.SqlException
                    Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, sqlE), sqlE)
        Catch ex As Exception
                Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by the three keys; unlike the insert and update paths, zeros are sent as the value
    ''' 0, not as NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdComboProduto As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) Implements IItemComboProdutoDAL._excluir
        Dim cmd As DbCommand
        ' The key arguments are passed to the builder, but the builder only declares the
        ' parameters, so the values are assigned here.
        cmd = _consultarComandoExcluir(BDados.Conexao, CdComboProduto, CdPessoaUsuaria, CdProduto)
        With cmd
            .Parameters("@Cd_ComboProduto").Value = CdComboProduto
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@Cd_Produto").Value = CdProduto
        End With
        Try
            cmd.ExecuteNonQuery()
        Catch sqlE As SqlClient.SqlException
                    Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, sqlE), sqlE)
        Catch ex As Exception
                Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Answers whether a matching row exists by running a scalar query and treating its result as
    ''' text.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdComboProduto As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Boolean Implements IItemComboProdutoDAL._existe
        Dim sql As String
        Dim cmd As SqlClient.SqlCommand
        Dim Retorno As String
        ' As in _consultar, only nonzero keys are bound, and the SQL is built from the same
        ' values.
        sql = ItemComboProdutoDALSQL._existeSQLSelect(CdComboProduto, CdPessoaUsuaria, CdProduto)
        cmd = new SqlClient.SqlCommand(sql, BDados.Conexao)
        
        If CdComboProduto <> 0 Then
        With cmd
             .Parameters.Add("@CdComboProduto", SqlDbType.Int)
             .Parameters("@CdComboProduto").Value = CdComboProduto
        End With
        End If
        If CdPessoaUsuaria <> 0 Then
        With cmd
             .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
             .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        End If
        If CdProduto <> 0 Then
        With cmd
             .Parameters.Add("@CdProduto", SqlDbType.Int)
             .Parameters("@CdProduto").Value = CdProduto
        End With
        End If
        Try
            ' ExecuteScalar returns Nothing when the query yields no row; assigning it to a String
            ' keeps Nothing, and in VB Nothing compares equal to String.Empty.
            Retorno = cmd.ExecuteScalar()
            ' So no row, or a first column that converts to an empty string, gives False; any
            ' other value gives True.
            If Retorno = String.Empty Then
                Return False
            Else
                Return True
            End If
        Catch sqlE As SqlClient.SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, sqlE), sqlE)
        Catch ex As Exception
                Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the identifier query and converts its single value with CInt, so a non-numeric result
    ''' raises a conversion error, which is rethrown without wrapping.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IItemComboProdutoDAL._consultarIdentificador
        Dim sql As String
        Dim cmd As SqlClient.SqlCommand
        sql = ItemComboProdutoDALSQL._consultarSQLSelectIdentificador()
        cmd = New SqlClient.SqlCommand(sql, BDados.Conexao)
        Try
            Return CInt(cmd.ExecuteScalar)
        Catch sqlE As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, sqlE), sqlE)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored checksum for one row as an Integer, binding only the nonzero keys as the
    ''' other lookups do.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdComboProduto As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Integer Implements IItemComboProdutoDAL._obterNoCheckSum
        Dim sql As String
        Dim cmd As SqlClient.SqlCommand
        sql = ItemComboProdutoDALSQL._obterNoCheckSumSQLSelect(CdComboProduto, CdPessoaUsuaria, CdProduto)
        cmd = new SqlClient.SqlCommand(sql, BDados.Conexao)
        
        If CdComboProduto <> 0 Then
        With cmd
             .Parameters.Add("@CdComboProduto", SqlDbType.Int)
             .Parameters("@CdComboProduto").Value = CdComboProduto
        End With
        End If
        If CdPessoaUsuaria <> 0 Then
        With cmd
             .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
             .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        End If
        If CdProduto <> 0 Then
        With cmd
             .Parameters.Add("@CdProduto", SqlDbType.Int)
             .Parameters("@CdProduto").Value = CdProduto
        End With
        End If
        Try
            ' A DBNull scalar is handled before CInt, which cannot convert DBNull.
            If IsDBNull(cmd.ExecuteScalar()) Then
                ' Returning Nothing from an Integer function yields 0, so a NULL checksum reaches
                ' the caller as 0.
                Return Nothing
            Else
                Return CInt(cmd.ExecuteScalar)
            End If
        Catch sqlE As SqlClient.SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, sqlE), sqlE)
        Catch ex As Exception
                Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Recomputes the checksum of one row, identified by the three keys taken from the business
    ''' object, with zeros sent as NULL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ItemComboProdutoBO As ItemComboProdutoBO) Implements IItemComboProdutoDAL._atualizarCheckSumDeRegistroPAF
        Dim cmd As DbCommand
        ' This builder declares only the three key parameters, so just those are filled below.
        cmd = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With ItemComboProdutoBO
            If .CdComboProduto <> 0 Then
                cmd.Parameters("@Cd_ComboProduto").Value = .CdComboProduto
            Else
                cmd.Parameters("@Cd_ComboProduto").Value = System.Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            If .CdProduto <> 0 Then
                cmd.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                cmd.Parameters("@Cd_Produto").Value = System.Convert.DBNull
            End If
        End With
        Try
            cmd.ExecuteNonQuery()
        Catch sqlE As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, sqlE), sqlE)
        Catch ex As Exception
                Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Updates the table-level checksum with a parameterless command; the amount of work done
    ''' depends entirely on the SQL from _selectUpDateCheckSumDeTabelaPAFSQL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IItemComboProdutoDAL._atualizarCheckSumDeTabelaPAF
        Dim cmd As DbCommand
        cmd = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            cmd.ExecuteNonQuery()
        Catch sqlE As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, sqlE), sqlE)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the table-validation query's scalar equals 0; any other number leaves
    ''' _validado at False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IItemComboProdutoDAL._validarCheckSumDeTabelaPAF
        Dim cmd As SqlClient.SqlCommand
        Dim sql As String
        Dim _validado As Boolean = False
        sql = ItemComboProdutoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        cmd = New SqlClient.SqlCommand(sql, BDados.Conexao)
        Try
            ' The Object result is compared with 0 through late binding, so a numeric 0 passes and
            ' a value such as 3 fails.
            If cmd.ExecuteScalar = 0 Then
                _validado = True
            End If
            Return _validado
        Catch sqlE As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, sqlE), sqlE)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validates one row's checksum; unlike the other commands with an object argument, this one
    ''' declares its parameters inline instead of using a builder.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ItemComboProdutoBO As ItemComboProdutoBO) As Boolean Implements IItemComboProdutoDAL._validarCheckSumDeRegistroPAF
        Dim sql As String
        Dim cmd As SqlClient.SqlCommand
        Dim _validado As Boolean
        sql = ItemComboProdutoDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        cmd = New SqlClient.SqlCommand(sql, BDados.Conexao)
        ' Parameter names here carry underscores like the write commands, and zero keys are sent
        ' as NULL, unlike the lookup methods, which leave a zero key unbound.
        cmd.Parameters.Add("@Cd_ComboProduto", SqlDbType.Int, 10, "Cd_ComboProduto")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        With ItemComboProdutoBO
            If .CdComboProduto <> 0 Then
                cmd.Parameters("@Cd_ComboProduto").Value = .CdComboProduto
            Else
                cmd.Parameters("@Cd_ComboProduto").Value = System.Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            If .CdProduto <> 0 Then
                cmd.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                cmd.Parameters("@Cd_Produto").Value = System.Convert.DBNull
            End If
        End With
        Try
            ' As in the table check, only a scalar of 0 sets _validado; the Boolean starts as
            ' False by default.
            If cmd.ExecuteScalar = 0 Then
                _validado = True
            End If
            Return _validado
        Catch sqlE As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, sqlE), sqlE)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Creates the insert command on the given connection with all six parameters declared but no
    ''' values; _incluir must set each one before executing.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String
        Dim cmd As SqlClient.SqlCommand
        sql = ItemComboProdutoDALSQL._consultarSQLInsert()
        cmd = New SqlClient.SqlCommand(sql, conexao)
        ' The Add overload used here takes name, type, size and source column; the source column
        ' names only matter when the command is used with a data adapter.
        cmd.Parameters.Add("@Cd_ComboProduto", SqlDbType.Int, 10, "Cd_ComboProduto")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        ' Ic_Sincronizado is a bit and the two quantities are decimals; the declared size of 15 is
        ' passed as it is to the provider.
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Qt_Unidade", SqlDbType.Decimal, 15, "Qt_Unidade")
        cmd.Parameters.Add("@Vl_Desconto", SqlDbType.Decimal, 15, "Vl_Desconto")
        Return cmd
    End Function

    ''' <summary>
    ''' Declares the same six parameters as the insert builder, for the update SQL; _alterar fills
    ''' them.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String
        Dim cmd As SqlClient.SqlCommand
        sql = ItemComboProdutoDALSQL._consultarSQLUpdate()
        cmd = New SqlClient.SqlCommand(sql, conexao)
        cmd.Parameters.Add("@Cd_ComboProduto", SqlDbType.Int, 10, "Cd_ComboProduto")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Qt_Unidade", SqlDbType.Decimal, 15, "Qt_Unidade")
        cmd.Parameters.Add("@Vl_Desconto", SqlDbType.Decimal, 15, "Vl_Desconto")
        Return cmd
    End Function

    ''' <summary>
    ''' The three key arguments are not used here; the parameters are only declared, and _excluir
    ''' assigns their values afterwards.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdComboProduto As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As DbCommand
        Dim sql As String
        Dim cmd As SqlClient.SqlCommand
        sql = ItemComboProdutoDALSQL._consultarSQLDelete()
        cmd = New SqlClient.SqlCommand(sql, conexao)
        cmd.Parameters.Add("@Cd_ComboProduto", SqlDbType.Int, 10, "Cd_ComboProduto")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        Return cmd
    End Function

    ''' <summary>
    ''' Builds the row-checksum update with just the three key parameters, which
    ''' _atualizarCheckSumDeRegistroPAF fills.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String
        Dim cmd As SqlClient.SqlCommand
        sql = ItemComboProdutoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        cmd = New SqlClient.SqlCommand(sql, conexao)
        cmd.Parameters.Add("@Cd_ComboProduto", SqlDbType.Int, 10, "Cd_ComboProduto")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        Return cmd
    End Function

    ''' <summary>
    ''' Builds the table-checksum update with no parameters, so it can be executed as soon as it is
    ''' returned.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String
        Dim cmd As SqlClient.SqlCommand
        sql = ItemComboProdutoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        cmd = New SqlClient.SqlCommand(sql, conexao)
        Return cmd
    End Function

End Class
