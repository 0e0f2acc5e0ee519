' Data access for RegistroE2 rows on SQL Server, exposed through the IRegistroE2DAL contract.
' Query methods take SQL text from RegistroE2DALSQL, bind integer keys on an SqlCommand over the
' caller's connection and return a reader, a scalar or nothing. Write methods take a pre-shaped
' command from the builders in the "Comandos" region, copy RegistroE2BO fields into its parameters
' and execute it. Every execution wraps an SqlException in ExecuteSqlException, using
' MergeSqlEParametro on the command and the error. Connections and readers are never opened or
' closed here, so the caller owns their lifetime and any transaction.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Every contract member is Private, so callers reach them only through an IRegistroE2DAL
''' reference. None of these methods assigns to its ByRef arguments, so callers' variables come back
''' unchanged.
''' </summary>
Public Class RegistroE2DALSqlServer
    Implements IRegistroE2DAL

#Region "Declaração da Implementação do Contrato"

    ''' <summary>
    ''' Zero in either key means "not given": that parameter is not added, and the same two values
    ''' go to the SQL builder. The returned reader stays open on BDados.Conexao, so the caller must
    ''' close it before that connection runs another command.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdPessoaUsuaria As Integer = 0, Optional CdProduto As Integer = 0) As System.Data.Common.DbDataReader Implements IRegistroE2DAL._consultar
        Dim Sql As String = RegistroE2DALSQL._consultarSQLSelect(CdPessoaUsuaria, CdProduto)

        Dim cm As New SqlCommand(Sql, BDados.Conexao)

        ' Parameters must match the placeholders in the generated text. If the text uses
        ' @CdPessoaUsuaria while the code is 0, SQL Server rejects the query for an undeclared
        ' variable.
        If CdPessoaUsuaria <> 0 Then
            With cm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProduto <> 0 Then
            With cm
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        Try
            Return cm.ExecuteReader()
        Catch ex As SqlException
            ' MergeSqlEParametro receives both the command and the error, and the original
            ' exception is passed as the second constructor argument.
            Throw New ExecuteSqlException(MergeSqlEParametro(cm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Binds keys the same way as _consultar, but both keys are required by the signature. A zero
    ''' key still leaves its parameter out rather than sending 0.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As System.Data.Common.DbDataReader Implements IRegistroE2DAL._obter
        Dim Sql As String = RegistroE2DALSQL._obterSQLSelect(CdPessoaUsuaria, CdProduto)

        Dim cm As New SqlCommand(Sql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With cm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProduto <> 0 Then
            With cm
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        Try
            Return cm.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef RegistroE2BO As RegistroE2BO) Implements IRegistroE2DAL._incluir
        Dim cm As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With RegistroE2BO
            ' A zero code is stored as NULL rather than 0. For example, CdProduto = 0 writes a
            ' NULL Cd_Produto.
            If .CdPessoaUsuaria <> 0 Then
                cm.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cm.Parameters.Item("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If

            If .CdProduto <> 0 Then
                cm.Parameters.Item("@Cd_Produto").Value = .CdProduto
            Else
                cm.Parameters.Item("@Cd_Produto").Value = System.Convert.DBNull
            End If

            ' A string that is Nothing becomes NULL. An empty string is not Nothing, so it is
            ' written as an empty value.
            If .DsUnidade IsNot Nothing Then
                cm.Parameters.Item("@Ds_Unidade").Value = .DsUnidade
            Else
                cm.Parameters.Item("@Ds_Unidade").Value = System.Convert.DBNull
            End If

            If .NmProduto IsNot Nothing Then
                cm.Parameters.Item("@Nm_Produto").Value = .NmProduto
            Else
                cm.Parameters.Item("@Nm_Produto").Value = System.Convert.DBNull
            End If

            ' These four fields become NULL only when the property holds DBNull.Value; any other
            ' value, including 0 or False, is sent as is.
            If Not (IsDBNull(.NoChecksumPAF)) Then 'INTEGER
                cm.Parameters.Item("@No_ChecksumPAF").Value = .NoChecksumPAF
            Else
                cm.Parameters.Item("@No_ChecksumPAF").Value = System.Convert.DBNull
            End If

            If Not (IsDBNull(.QtEstoque)) Then 'NUMERIC
                cm.Parameters.Item("@Qt_Estoque").Value = .QtEstoque
            Else
                cm.Parameters.Item("@Qt_Estoque").Value = System.Convert.DBNull
            End If

            If Not (IsDBNull(.VlCustoMedio)) Then
                cm.Parameters.Item("@Vl_CustoMedio").Value = .VlCustoMedio
            Else
                cm.Parameters.Item("@Vl_CustoMedio").Value = System.Convert.DBNull
            End If

            If Not (IsDBNull(.IcSincronizado)) Then 'BOOLEAN SMALLINT
                cm.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cm.Parameters.Item("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If

        End With

        Try
            ' The affected-row count from ExecuteNonQuery is discarded, so nothing here signals a
            ' failed insert that raised no exception.
            cm.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors _incluir field for field, but uses the UPDATE command. Both keys are bound with the
    ''' same zero-to-NULL rule, so a zero key yields a NULL key parameter.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef RegistroE2BO As RegistroE2BO) Implements IRegistroE2DAL._alterar
        Dim cm As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With RegistroE2BO
            If .CdPessoaUsuaria <> 0 Then
                cm.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cm.Parameters.Item("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If

            If .CdProduto <> 0 Then
                cm.Parameters.Item("@Cd_Produto").Value = .CdProduto
            Else
                cm.Parameters.Item("@Cd_Produto").Value = System.Convert.DBNull
            End If

            If .DsUnidade IsNot Nothing Then
                cm.Parameters.Item("@Ds_Unidade").Value = .DsUnidade
            Else
                cm.Parameters.Item("@Ds_Unidade").Value = System.Convert.DBNull
            End If

            If .NmProduto IsNot Nothing Then
                cm.Parameters.Item("@Nm_Produto").Value = .NmProduto
            Else
                cm.Parameters.Item("@Nm_Produto").Value = System.Convert.DBNull
            End If

            If Not (IsDBNull(.NoChecksumPAF)) Then 'INTEGER
                cm.Parameters.Item("@No_ChecksumPAF").Value = .NoChecksumPAF
            Else
                cm.Parameters.Item("@No_ChecksumPAF").Value = System.Convert.DBNull
            End If

            If Not (IsDBNull(.QtEstoque)) Then 'NUMERIC
                cm.Parameters.Item("@Qt_Estoque").Value = .QtEstoque
            Else
                cm.Parameters.Item("@Qt_Estoque").Value = System.Convert.DBNull
            End If

            If Not (IsDBNull(.VlCustoMedio)) Then
                cm.Parameters.Item("@Vl_CustoMedio").Value = .VlCustoMedio
            Else
                cm.Parameters.Item("@Vl_CustoMedio").Value = System.Convert.DBNull
            End If

            If Not (IsDBNull(.IcSincronizado)) Then 'BOOLEAN SMALLINT
                cm.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cm.Parameters.Item("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If

        End With

        Try
            cm.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Unlike insert and update, the keys are bound directly, so a zero code is sent as 0, not
    ''' NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) Implements IRegistroE2DAL._excluir
        ' The builder takes the codes, but the shown builder only declares the parameters; the
        ' values are set just below.
        Dim cm As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdProduto)

        With cm
            .Parameters.Item("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Item("@Cd_Produto").Value = CdProduto
        End With

        Try
            cm.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the existence query returns a non-empty first column. Keys are bound with
    ''' the same zero-omits-parameter rule as _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Boolean Implements IRegistroE2DAL._existe
        Dim Sql As String = RegistroE2DALSQL._existeSQLSelect(CdPessoaUsuaria, CdProduto)

        Dim cm As New SqlCommand(Sql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With cm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProduto <> 0 Then
            With cm
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        Try
            ' The Object result is converted to String implicitly. When no row comes back,
            ' ExecuteScalar gives Nothing, and VB compares Nothing equal to String.Empty, so the
            ' function returns False.
            Dim s As String = cm.ExecuteScalar()
            If s <> String.Empty Then Return True Else Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs a parameterless query and returns its first column as Integer. CInt turns a Nothing
    ''' result, when there are no rows, into 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IRegistroE2DAL._consultarIdentificador
        Dim Sql As String = RegistroE2DALSQL._consultarSQLSelectIdentificador()

        Dim cm As New SqlCommand(Sql, BDados.Conexao)

        Try
            Return CInt(cm.ExecuteScalar)
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads one row's stored checksum value. A NULL column maps to 0, so a caller cannot tell a
    ''' NULL checksum from a stored 0.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Integer Implements IRegistroE2DAL._obterNoCheckSum
        Dim Sql As String = RegistroE2DALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdProduto)

        Dim cm As New SqlCommand(Sql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With cm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProduto <> 0 Then
            With cm
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        Try
            ' ExecuteScalar is called here to test for DBNull and again on the return line to read
            ' the value, so the query runs twice whenever a value exists.
            If IsDBNull(cm.ExecuteScalar) Then
                Return 0
            End If
            Return CInt(cm.ExecuteScalar)
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Binds only the two keys from RegistroE2BO to the checksum-update command. Zero keys become
    ''' NULL, as in _incluir.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RegistroE2BO As RegistroE2BO) Implements IRegistroE2DAL._atualizarCheckSumDeRegistroPAF
        Dim cm As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With RegistroE2BO
            If .CdPessoaUsuaria <> 0 Then
                cm.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cm.Parameters.Item("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If

            If .CdProduto <> 0 Then
                cm.Parameters.Item("@Cd_Produto").Value = .CdProduto
            Else
                cm.Parameters.Item("@Cd_Produto").Value = System.Convert.DBNull
            End If

        End With

        Try
            cm.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Executes the table-wide checksum update, which takes no parameters, so it relies entirely on
    ''' the SQL text from RegistroE2DALSQL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IRegistroE2DAL._atualizarCheckSumDeTabelaPAF
        Dim cm As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)


        Try
            cm.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IRegistroE2DAL._validarCheckSumDeTabelaPAF
        Dim Sql As String = RegistroE2DALSQL._selectValidarCheckSumDeTabelaPAFSQL

        Dim cm As New SqlCommand(Sql, BDados.Conexao)

        Dim r As Boolean = True

        Try

            Return r

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RegistroE2BO As RegistroE2BO) As Boolean Implements IRegistroE2DAL._validarCheckSumDeRegistroPAF
        Dim Sql As String = RegistroE2DALSQL._selectValidarCheckSumDeRegistroPAFSQL

        Dim cm As New SqlCommand(Sql, BDados.Conexao)

        Dim r As Boolean = True

        Try

            Return r
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try


    End Function

#End Region

#Region "Comandos"
    ''' <summary>
    ''' Shapes the INSERT command's eight parameters. Names, types and sizes here must line up with
    ''' the placeholders in RegistroE2DALSQL._consultarSQLInsert and with the assignments in
    ''' _incluir.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As DbCommand
        Dim Sql As String = RegistroE2DALSQL._consultarSQLInsert()

        Dim cm As New SqlCommand(Sql, conexao)

        ' The last argument is the source column name, which is used only when a data adapter maps
        ' DataRow columns. Here values are set by hand, so it does not affect these executions.
        cm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cm.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        ' For VarChar, SqlParameter truncates longer values to Size when sending. A 50-character
        ' NmProduto reaches the server as its first 40 characters, and DsUnidade is cut to 6.
        cm.Parameters.Add("@Ds_Unidade", SqlDbType.VarChar, 6, "Ds_Unidade")
        cm.Parameters.Add("@Nm_Produto", SqlDbType.VarChar, 40, "Nm_Produto")
        cm.Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
        ' For Decimal, Size does not set precision or scale, so the value's own digits are sent.
        cm.Parameters.Add("@Qt_Estoque", SqlDbType.Decimal, 15, "Qt_Estoque")
        cm.Parameters.Add("@Vl_CustoMedio", SqlDbType.Decimal, 15, "Vl_CustoMedio")
        ' A Bit parameter sends any nonzero or True value as 1 and zero or False as 0.
        cm.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 2, "Ic_Sincronizado")

        Return cm
    End Function

    ''' <summary>
    ''' Same parameter set as the insert builder, used with the UPDATE text. Any change to one
    ''' builder normally needs the same change in the other and in both copy routines.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As DbCommand
        Dim Sql As String = RegistroE2DALSQL._consultarSQLUpdate()

        Dim cm As New SqlCommand(Sql, conexao)

        cm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cm.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        cm.Parameters.Add("@Ds_Unidade", SqlDbType.VarChar, 6, "Ds_Unidade")
        cm.Parameters.Add("@Nm_Produto", SqlDbType.VarChar, 40, "Nm_Produto")
        cm.Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
        cm.Parameters.Add("@Qt_Estoque", SqlDbType.Decimal, 15, "Qt_Estoque")
        cm.Parameters.Add("@Vl_CustoMedio", SqlDbType.Decimal, 15, "Vl_CustoMedio")
        cm.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 2, "Ic_Sincronizado")

        Return cm
    End Function

    ''' <summary>
    ''' The key arguments are accepted but not used here. _excluir assigns the values after this
    ''' returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As DbCommand
        Dim Sql As String = RegistroE2DALSQL._consultarSQLDelete()

        Dim cm As New SqlCommand(Sql, conexao)

        cm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cm.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")

        Return cm
    End Function

    ''' <summary>
    ''' Declares only the two key parameters that _atualizarCheckSumDeRegistroPAF fills. The text
    ''' comes from RegistroE2DALSQL._selectUpDateCheckSumDeRegistroPAFSQL.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As DbCommand
        Dim Sql As String = RegistroE2DALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        Dim cm As New SqlCommand(Sql, conexao)

        cm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cm.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")

        Return cm
    End Function

    ''' <summary>
    ''' Returns a bare command with no parameters, matching _atualizarCheckSumDeTabelaPAF, which
    ''' executes it without binding anything.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As DbCommand
        Dim Sql As String = RegistroE2DALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        Dim cm As New SqlCommand(Sql, conexao)

        Return cm
    End Function

#End Region

End Class
