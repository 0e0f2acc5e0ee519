''' <summary>
''' Runs SQL Server reads and writes for a record keyed by three integers (CdPessoaUsuaria,
''' NoComandaEletronica, NoConsumoComandaEletronica), using SQL text from
''' ConsumoComandaEletronicaDALSQL and the open connection held in BancoDeDados.Conexao. The query
''' methods pass the key values to the SQL builder and then add a typed Int parameter only for each
''' nonzero key, so zero means "no filter" and the builder's text must agree. The write methods get
''' a command with its parameters already declared from the private _consultarComando* helpers and
''' then fill in the values, mapping zero or empty values to DBNull. Each executing method wraps a
''' SqlException in ExecuteSqlException built from the command and the error, and rethrows any other
''' exception.
''' </summary>
Public Class ConsumoComandaEletronicaDALSqlServer
    Implements IConsumoComandaEletronicaDAL

    ''' <summary>
    ''' Opens a forward-only reader over the rows that match the given keys, leaving each key that
    ''' is 0 out of both the SQL text and the parameters. The reader is returned still open on the
    ''' shared connection, so the caller must close it before running another command on that
    ''' connection, unless the connection allows multiple active result sets.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal NoComandaEletronica As Int32 = 0, Optional ByVal NoConsumoComandaEletronica As Int32 = 0) As Common.DbDataReader Implements IConsumoComandaEletronicaDAL._consultar
        Dim Sql As String
        ' The same three values go to the SQL builder, which decides which placeholders appear.
        ' The parameter blocks below must add exactly those, because SQL Server rejects a
        ' referenced parameter that has no value.
        Sql = ConsumoComandaEletronicaDALSQL._consultarSQLSelect(CdPessoaUsuaria, NoComandaEletronica, NoConsumoComandaEletronica)

        Dim cmd As SqlClient.SqlCommand
        cmd = New SqlClient.SqlCommand(Sql, BDados.Conexao)

        With cmd
            ' Zero marks a key as not given. With CdPessoaUsuaria = 0 and NoComandaEletronica = 5,
            ' only @NoComandaEletronica is added.
            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If
            If NoComandaEletronica <> 0 Then
                .Parameters.Add("@NoComandaEletronica", SqlDbType.Int)
                .Parameters("@NoComandaEletronica").Value = NoComandaEletronica
            End If
            If NoConsumoComandaEletronica <> 0 Then
                .Parameters.Add("@NoConsumoComandaEletronica", SqlDbType.Int)
                .Parameters("@NoConsumoComandaEletronica").Value = NoConsumoComandaEletronica
            End If
        End With

        Try
            Dim dr As SqlClient.SqlDataReader
            dr = cmd.ExecuteReader()
            Return dr
        Catch exc As SqlClient.SqlException
            ' The original SqlException is kept as the inner exception, so its error number and
            ' server message stay available to callers.
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Function

    ''' <summary>
    ''' Follows the same flow as _consultar but uses the _obter SQL text. It takes the keys ByRef
    ''' with no defaults, so callers must pass all three; any key that is 0 is still left out of the
    ''' filter.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NoComandaEletronica As Int32, ByRef NoConsumoComandaEletronica As Int32) As Common.DbDataReader Implements IConsumoComandaEletronicaDAL._obter
        Dim Sql As String
        Sql = ConsumoComandaEletronicaDALSQL._obterSQLSelect(CdPessoaUsuaria, NoComandaEletronica, NoConsumoComandaEletronica)

        Dim cmd As SqlClient.SqlCommand
        cmd = New SqlClient.SqlCommand(Sql, BDados.Conexao)

        With cmd
            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If
            If NoComandaEletronica <> 0 Then
                .Parameters.Add("@NoComandaEletronica", SqlDbType.Int)
                .Parameters("@NoComandaEletronica").Value = NoComandaEletronica
            End If
            If NoConsumoComandaEletronica <> 0 Then
                .Parameters.Add("@NoConsumoComandaEletronica", SqlDbType.Int)
                .Parameters("@NoConsumoComandaEletronica").Value = NoConsumoComandaEletronica
            End If
        End With

        Try
            Dim dr As SqlClient.SqlDataReader
            dr = cmd.ExecuteReader()
            Return dr
        Catch exc As SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Function

    ''' <summary>
    ''' Inserts one record from the BO. The command arrives with eleven parameters declared, and
    ''' each one gets a value here, so none is left unset at execution.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ConsumoComandaEletronicaBO As ConsumoComandaEletronicaBO) Implements IConsumoComandaEletronicaDAL._incluir
        Dim cmd As Common.DbCommand
        cmd = _consultarComandoIncluir(BDados.Conexao)

        With ConsumoComandaEletronicaBO
            ' Integer fields equal to 0 are written as NULL, so 0 can never be stored in these
            ' columns through this method.
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdProduto <> 0 Then
                cmd.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                cmd.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If
            ' DtEmissao is compared to Nothing, which is the default value of its type, so an
            ' unset date becomes NULL rather than being sent as that default.
            If .DtEmissao <> Nothing Then
                cmd.Parameters("@Dt_Emissao").Value = .DtEmissao
            Else
                cmd.Parameters("@Dt_Emissao").Value = Convert.DBNull
            End If
            ' IcSincronizado, NoAndamento and QtUnidade are tested only with IsDBNull, so a value
            ' of 0 or False is written as it is, unlike the integer fields handled by zero checks.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoAndamento) Then
                cmd.Parameters("@No_Andamento").Value = .NoAndamento
            Else
                cmd.Parameters("@No_Andamento").Value = Convert.DBNull
            End If
            ' The key fields follow the zero-to-NULL rule too. A BO whose
            ' NoConsumoComandaEletronica is 0 sends NULL for that key.
            If .NoComandaEletronica <> 0 Then
                cmd.Parameters("@No_ComandaEletronica").Value = .NoComandaEletronica
            Else
                cmd.Parameters("@No_ComandaEletronica").Value = Convert.DBNull
            End If
            If .NoConsumoComandaEletronica <> 0 Then
                cmd.Parameters("@No_ConsumoComandaEletronica").Value = .NoConsumoComandaEletronica
            Else
                cmd.Parameters("@No_ConsumoComandaEletronica").Value = Convert.DBNull
            End If
            If .NoCupomFiscal <> 0 Then
                cmd.Parameters("@No_CupomFiscal").Value = .NoCupomFiscal
            Else
                cmd.Parameters("@No_CupomFiscal").Value = Convert.DBNull
            End If
            If .NoImpressora <> 0 Then
                cmd.Parameters("@No_Impressora").Value = .NoImpressora
            Else
                cmd.Parameters("@No_Impressora").Value = Convert.DBNull
            End If
            If .NoItem <> 0 Then
                cmd.Parameters("@No_Item").Value = .NoItem
            Else
                cmd.Parameters("@No_Item").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtUnidade) Then
                cmd.Parameters("@Qt_Unidade").Value = .QtUnidade
            Else
                cmd.Parameters("@Qt_Unidade").Value = Convert.DBNull
            End If
        End With

        Try
            ' The affected-row count from ExecuteNonQuery is discarded, so an insert that the SQL
            ' text turns into zero rows is not reported.
            cmd.ExecuteNonQuery()
        Catch exc As SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Sub

    ''' <summary>
    ''' Updates a record with the same eleven-parameter mapping as _incluir, including the
    ''' zero-to-NULL rule. The SQL text from _consultarSQLUpdate decides which parameters locate the
    ''' row and which ones overwrite columns.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ConsumoComandaEletronicaBO As ConsumoComandaEletronicaBO) Implements IConsumoComandaEletronicaDAL._alterar
        Dim cmd As Common.DbCommand
        cmd = _consultarComandoAtualizar(BDados.Conexao)

        With ConsumoComandaEletronicaBO
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdProduto <> 0 Then
                cmd.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                cmd.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If
            If .DtEmissao <> Nothing Then
                cmd.Parameters("@Dt_Emissao").Value = .DtEmissao
            Else
                cmd.Parameters("@Dt_Emissao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoAndamento) Then
                cmd.Parameters("@No_Andamento").Value = .NoAndamento
            Else
                cmd.Parameters("@No_Andamento").Value = Convert.DBNull
            End If
            If .NoComandaEletronica <> 0 Then
                cmd.Parameters("@No_ComandaEletronica").Value = .NoComandaEletronica
            Else
                cmd.Parameters("@No_ComandaEletronica").Value = Convert.DBNull
            End If
            If .NoConsumoComandaEletronica <> 0 Then
                cmd.Parameters("@No_ConsumoComandaEletronica").Value = .NoConsumoComandaEletronica
            Else
                cmd.Parameters("@No_ConsumoComandaEletronica").Value = Convert.DBNull
            End If
            If .NoCupomFiscal <> 0 Then
                cmd.Parameters("@No_CupomFiscal").Value = .NoCupomFiscal
            Else
                cmd.Parameters("@No_CupomFiscal").Value = Convert.DBNull
            End If
            If .NoImpressora <> 0 Then
                cmd.Parameters("@No_Impressora").Value = .NoImpressora
            Else
                cmd.Parameters("@No_Impressora").Value = Convert.DBNull
            End If
            If .NoItem <> 0 Then
                cmd.Parameters("@No_Item").Value = .NoItem
            Else
                cmd.Parameters("@No_Item").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtUnidade) Then
                cmd.Parameters("@Qt_Unidade").Value = .QtUnidade
            Else
                cmd.Parameters("@Qt_Unidade").Value = Convert.DBNull
            End If
        End With

        Try
            ' As in _incluir, the affected-row count is ignored, so updating keys that match no
            ' row finishes without error.
            cmd.ExecuteNonQuery()
        Catch exc As SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by the three key values. Unlike the query methods, it always sets all three
    ''' parameters, so a 0 is sent as the value 0 and is neither left out nor turned into NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NoComandaEletronica As Int32, ByRef NoConsumoComandaEletronica As Int32) Implements IConsumoComandaEletronicaDAL._excluir
        Dim cmd As Common.DbCommand
        cmd = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, NoComandaEletronica, NoConsumoComandaEletronica)

        ' Values are assigned by name after the command is built, so a parameter name changed in
        ' the helper but not here fails at this lookup, before anything runs.
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        cmd.Parameters("@No_ComandaEletronica").Value = NoComandaEletronica
        cmd.Parameters("@No_ConsumoComandaEletronica").Value = NoConsumoComandaEletronica

        Try
            ' No row count is checked, so deleting keys that do not exist completes silently.
            cmd.ExecuteNonQuery()
        Catch exc As SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the _existe query returns a value for the given keys, using the same
    ''' zero-means-omit parameter rule as _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NoComandaEletronica As Int32, ByRef NoConsumoComandaEletronica As Int32) As Boolean Implements IConsumoComandaEletronicaDAL._existe
        Dim Sql As String
        Sql = ConsumoComandaEletronicaDALSQL._existeSQLSelect(CdPessoaUsuaria, NoComandaEletronica, NoConsumoComandaEletronica)

        Dim cmd As SqlClient.SqlCommand
        cmd = New SqlClient.SqlCommand(Sql, BDados.Conexao)

        With cmd
            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If
            If NoComandaEletronica <> 0 Then
                .Parameters.Add("@NoComandaEletronica", SqlDbType.Int)
                .Parameters("@NoComandaEletronica").Value = NoComandaEletronica
            End If
            If NoConsumoComandaEletronica <> 0 Then
                .Parameters.Add("@NoConsumoComandaEletronica", SqlDbType.Int)
                .Parameters("@NoConsumoComandaEletronica").Value = NoConsumoComandaEletronica
            End If
        End With

        Try
            Dim Ret As String
            ' ExecuteScalar gives Nothing when the query returns no rows. Converted to String it
            ' stays Nothing, and VB's <> treats Nothing as equal to String.Empty, so the method
            ' returns False. A non-empty first column in the first row gives True.
            Ret = CType(cmd.ExecuteScalar, String)

            If Ret <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch exc As SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Function

    ''' <summary>
    ''' Returns the single integer produced by the builder's identifier query. No parameters are
    ''' involved, so the result depends only on the data visible through BDados.Conexao.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements IConsumoComandaEletronicaDAL._consultarIdentificador
        Dim Sql As String
        Sql = ConsumoComandaEletronicaDALSQL._consultarSQLSelectIdentificador()

        Dim cmd As SqlClient.SqlCommand
        cmd = New SqlClient.SqlCommand(Sql, BDados.Conexao)

        Try
            ' CType converts the boxed scalar to Int32. A numeric result of another integral type
            ' is accepted as long as it fits in Int32.
            Return CType(cmd.ExecuteScalar, Int32)
        Catch exc As SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Function

    ''' <summary>
    ''' Returns the value the builder's checksum query produces for the given keys, using the usual
    ''' zero-means-omit parameter rule, or 0 when the query yields DBNull.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NoComandaEletronica As Int32, ByRef NoConsumoComandaEletronica As Int32) As Int32 Implements IConsumoComandaEletronicaDAL._obterNoCheckSum
        Dim Sql As String
        Sql = ConsumoComandaEletronicaDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NoComandaEletronica, NoConsumoComandaEletronica)

        Dim cmd As SqlClient.SqlCommand
        cmd = New SqlClient.SqlCommand(Sql, BDados.Conexao)

        With cmd
            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If
            If NoComandaEletronica <> 0 Then
                .Parameters.Add("@NoComandaEletronica", SqlDbType.Int)
                .Parameters("@NoComandaEletronica").Value = NoComandaEletronica
            End If
            If NoConsumoComandaEletronica <> 0 Then
                .Parameters.Add("@NoConsumoComandaEletronica", SqlDbType.Int)
                .Parameters("@NoConsumoComandaEletronica").Value = NoConsumoComandaEletronica
            End If
        End With

        Try
            ' When the first result is DBNull the method returns 0, so a real value of 0 and an
            ' absent one look the same to callers. Otherwise the query runs a second time and that
            ' result is returned, converted implicitly to Int32. No rows gives Nothing, which also
            ' converts to 0.
            If IsDBNull(cmd.ExecuteScalar) Then
                Return 0
            Else
                Return cmd.ExecuteScalar
            End If
        Catch exc As SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Function

    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim Sql As String
        Sql = ConsumoComandaEletronicaDALSQL._consultarSQLInsert()

        Dim cmd As SqlClient.SqlCommand
        cmd = New SqlClient.SqlCommand(Sql, conexao)

        ' The fourth argument is the source column, which is read only when the command is used
        ' with a data adapter. The size argument does not limit values of fixed-length types such
        ' as Int, Bit and DateTime.
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        cmd.Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@No_Andamento", SqlDbType.Int, 10, "No_Andamento")
        cmd.Parameters.Add("@No_ComandaEletronica", SqlDbType.Int, 10, "No_ComandaEletronica")
        cmd.Parameters.Add("@No_ConsumoComandaEletronica", SqlDbType.Int, 10, "No_ConsumoComandaEletronica")
        cmd.Parameters.Add("@No_CupomFiscal", SqlDbType.Int, 10, "No_CupomFiscal")
        cmd.Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
        cmd.Parameters.Add("@No_Item", SqlDbType.Int, 10, "No_Item")
        cmd.Parameters.Add("@Qt_Unidade", SqlDbType.Decimal, 15, "Qt_Unidade")

        Return cmd
    End Function

    ''' <summary>
    ''' Declares the same eleven parameters as the insert helper. _alterar assigns exactly these
    ''' names, so adding or renaming a column means changing this list, the update SQL text and
    ''' _alterar together.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim Sql As String
        Sql = ConsumoComandaEletronicaDALSQL._consultarSQLUpdate()

        Dim cmd As SqlClient.SqlCommand
        cmd = New SqlClient.SqlCommand(Sql, conexao)

        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        cmd.Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@No_Andamento", SqlDbType.Int, 10, "No_Andamento")
        cmd.Parameters.Add("@No_ComandaEletronica", SqlDbType.Int, 10, "No_ComandaEletronica")
        cmd.Parameters.Add("@No_ConsumoComandaEletronica", SqlDbType.Int, 10, "No_ConsumoComandaEletronica")
        cmd.Parameters.Add("@No_CupomFiscal", SqlDbType.Int, 10, "No_CupomFiscal")
        cmd.Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
        cmd.Parameters.Add("@No_Item", SqlDbType.Int, 10, "No_Item")
        cmd.Parameters.Add("@Qt_Unidade", SqlDbType.Decimal, 15, "Qt_Unidade")

        Return cmd
    End Function

    ''' <summary>
    ''' Declares only the three key parameters that the delete text references. _excluir assigns
    ''' their values after this method returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdPessoaUsuaria As Int32, ByRef NoComandaEletronica As Int32, ByRef NoConsumoComandaEletronica As Int32) As Common.DbCommand
        Dim Sql As String
        Sql = ConsumoComandaEletronicaDALSQL._consultarSQLDelete()

        Dim cmd As SqlClient.SqlCommand
        cmd = New SqlClient.SqlCommand(Sql, conexao)

        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@No_ComandaEletronica", SqlDbType.Int, 10, "No_ComandaEletronica")
        cmd.Parameters.Add("@No_ConsumoComandaEletronica", SqlDbType.Int, 10, "No_ConsumoComandaEletronica")

        Return cmd
    End Function
End Class
