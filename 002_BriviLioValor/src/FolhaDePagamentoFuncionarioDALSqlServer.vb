' Implements the SQL Server data access for payroll-per-employee records, keyed by the pair
' (CdFolhaDePagamento, CdFuncionario, CdPessoaUsuaria) triple. SQL text always comes from
' FolhaDePagamentoFuncionarioDALSQL, and this class binds values to it as SqlCommand parameters on
' the connection held by BancoDeDados. Lookups add a parameter only for filters that are non-zero
' or non-empty, so the generated SQL and the parameters must agree on the same conditions. Writes
' use helper builders that declare every parameter up front, then fill each one from the business
' object, sending DBNull for absent values. Every execution wraps a SqlException in
' ExecuteSqlException with the command details.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' All members are Private but bound to IFolhaDePagamentoFuncionarioDAL through Implements, so
''' callers reach them only through an interface reference, never through this class type directly.
''' </summary>
Public Class FolhaDePagamentoFuncionarioDALSqlServer
    Implements IFolhaDePagamentoFuncionarioDAL

    Private Function _consultar(ByRef BDados As BancoDeDados,
                        Optional ByVal CdFolhaDePagamento As Integer = Nothing,
                        Optional ByVal CdFuncionario As Integer = Nothing,
                        Optional ByVal CdPessoaUsuaria As Integer = Nothing,
                        Optional ByVal CdVale As Integer = Nothing,
                        Optional ByVal NoContasAPagar As Integer = Nothing,
                        Optional ByVal NmFuncionario As String = "") As Common.DbDataReader Implements IFolhaDePagamentoFuncionarioDAL._consultar

        ' The builder receives the same arguments that decide which parameters are added below, so
        ' the placeholders in cmdTexto line up with the parameters; changing one rule without the
        ' other gives an undeclared-variable error from SQL Server.
        Dim cmdTexto = FolhaDePagamentoFuncionarioDALSQL._consultarSQLSelect(CdFolhaDePagamento, CdFuncionario, CdPessoaUsuaria, CdVale, NoContasAPagar, NmFuncionario)
        ' The DirectCast requires BDados.Conexao to be a SqlConnection; any other DbConnection
        ' type throws InvalidCastException here.
        Dim ComandoSQL As New SqlCommand(cmdTexto, DirectCast(BDados.Conexao, SqlConnection))
        ' Comparing an Integer with Nothing compares it with 0, so a real key value of 0 can never
        ' be used as a filter.
        If Not CdFolhaDePagamento = Nothing Then
            With ComandoSQL
                .Parameters.Add("@CdFolhaDePagamento", SqlDbType.Int)
                .Parameters("@CdFolhaDePagamento").Value = CdFolhaDePagamento
            End With
        End If
        If Not CdFuncionario = Nothing Then
            With ComandoSQL
                .Parameters.Add("@CdFuncionario", SqlDbType.Int)
                .Parameters("@CdFuncionario").Value = CdFuncionario
            End With
        End If
        If Not CdPessoaUsuaria = Nothing Then
            With ComandoSQL
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If Not CdVale = Nothing Then
            With ComandoSQL
                .Parameters.Add("@CdVale", SqlDbType.Int)
                .Parameters("@CdVale").Value = CdVale
            End With
        End If
        If Not NoContasAPagar = Nothing Then
            With ComandoSQL
                .Parameters.Add("@NoContasAPagar", SqlDbType.Int)
                .Parameters("@NoContasAPagar").Value = NoContasAPagar
            End With
        End If
        ' A Nothing string also compares equal to String.Empty in Visual Basic, so both Nothing
        ' and "" leave the name filter out.
        If NmFuncionario <> String.Empty Then
            With ComandoSQL
                .Parameters.Add("@NmFuncionario", SqlDbType.VarChar)
                .Parameters("@NmFuncionario").Value = NmFuncionario
            End With
        End If
        ' The caller owns the returned reader and must close it; while it stays open, SQL Server
        ' refuses other commands on the same connection unless multiple active result sets are
        ' enabled.
        Try
            Return ComandoSQL.ExecuteReader
        Catch exSQL As SqlException
            ' The wrapping exception carries a message built from the command and the original
            ' error, and keeps the SqlException as its inner exception so the server error number
            ' and details stay available.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(ComandoSQL, exSQL), exSQL)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads a single record by its three key fields, using the same zero-means-absent rule as the
    ''' general query; if a key is 0, its parameter is left out and the generated SQL must not
    ''' reference it.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdFolhaDePagamento As Integer, ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer) As Common.DbDataReader Implements IFolhaDePagamentoFuncionarioDAL._obter
        Dim cmdTexto = FolhaDePagamentoFuncionarioDALSQL._obterSQLSelect(CdFolhaDePagamento, CdFuncionario, CdPessoaUsuaria)
        Dim ComandoSQL As New SqlCommand(cmdTexto, DirectCast(BDados.Conexao, SqlConnection))
        If Not CdFolhaDePagamento = Nothing Then
            With ComandoSQL
                .Parameters.Add("@CdFolhaDePagamento", SqlDbType.Int)
                .Parameters("@CdFolhaDePagamento").Value = CdFolhaDePagamento
            End With
        End If
        If Not CdFuncionario = Nothing Then
            With ComandoSQL
                .Parameters.Add("@CdFuncionario", SqlDbType.Int)
                .Parameters("@CdFuncionario").Value = CdFuncionario
            End With
        End If
        If Not CdPessoaUsuaria = Nothing Then
            With ComandoSQL
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            Return ComandoSQL.ExecuteReader
        Catch exSQL As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(ComandoSQL, exSQL), exSQL)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one record from the business object, mapping each property to a parameter declared
    ''' by _consultarComandoIncluir. Key and code fields that are 0 are stored as NULL, and value
    ''' fields that are DBNull are stored as NULL.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef FolhaDePagamentoFuncionarioBO As FolhaDePagamentoFuncionarioBO) Implements IFolhaDePagamentoFuncionarioDAL._incluir
        ' The builder declares all eleven parameters by name; the lookups below by Parameters.Item
        ' fail if a name here differs from one declared there.
        Dim ComandoSQL As Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With FolhaDePagamentoFuncionarioBO
            ' Integer fields follow the zero-means-absent rule: a CdFolhaDePagamento of 0 is
            ' written as SQL NULL rather than 0.
            If Not .CdFolhaDePagamento = Nothing Then
                ComandoSQL.Parameters.Item("@Cd_FolhaDePagamento").Value = .CdFolhaDePagamento
            Else
                ComandoSQL.Parameters.Item("@Cd_FolhaDePagamento").Value = Convert.DBNull
            End If

            If Not .CdFuncionario = Nothing Then
                ComandoSQL.Parameters.Item("@Cd_Funcionario").Value = .CdFuncionario
            Else
                ComandoSQL.Parameters.Item("@Cd_Funcionario").Value = Convert.DBNull
            End If

            If Not .CdPessoaUsuaria = Nothing Then
                ComandoSQL.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                ComandoSQL.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If Not .CdVale = Nothing Then
                ComandoSQL.Parameters.Item("@Cd_Vale").Value = .CdVale
            Else
                ComandoSQL.Parameters.Item("@Cd_Vale").Value = Convert.DBNull
            End If

            ' The flag and money fields are tested with IsDBNull instead of against Nothing, so a
            ' value of 0 or False is written as-is and only DBNull becomes NULL.
            If Not IsDBNull(.IcSincronizado) Then
                ComandoSQL.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                ComandoSQL.Parameters.Item("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If Not .NoContasAPagar = Nothing Then
                ComandoSQL.Parameters.Item("@No_ContasAPagar").Value = .NoContasAPagar
            Else
                ComandoSQL.Parameters.Item("@No_ContasAPagar").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlContaRecebida) Then
                ComandoSQL.Parameters.Item("@Vl_ContaRecebida").Value = .VlContaRecebida
            Else
                ComandoSQL.Parameters.Item("@Vl_ContaRecebida").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlDescontos) Then
                ComandoSQL.Parameters.Item("@Vl_Descontos").Value = .VlDescontos
            Else
                ComandoSQL.Parameters.Item("@Vl_Descontos").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlSalario) Then
                ComandoSQL.Parameters.Item("@Vl_Salario").Value = .VlSalario
            Else
                ComandoSQL.Parameters.Item("@Vl_Salario").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlSaldo) Then
                ComandoSQL.Parameters.Item("@Vl_Saldo").Value = .VlSaldo
            Else
                ComandoSQL.Parameters.Item("@Vl_Saldo").Value = Convert.DBNull
            End If

            If Not .CdTipoDocumentoDespesa = Nothing Then
                ComandoSQL.Parameters.Item("@Cd_TipoDocumentoDespesa").Value = .CdTipoDocumentoDespesa
            Else
                ComandoSQL.Parameters.Item("@Cd_TipoDocumentoDespesa").Value = Convert.DBNull
            End If

        End With
        ' ExecuteNonQuery runs within whatever transaction state the connection already has; this
        ' method neither opens nor commits one.
        Try
            ComandoSQL.ExecuteNonQuery()
        Catch exSQL As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(ComandoSQL, exSQL), exSQL)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Updates a record with the same property-to-parameter mapping as _incluir, but with the text
    ''' from _consultarSQLUpdate. The key fields are sent as well, and with the zero-means-absent
    ''' rule a key of 0 is sent as NULL.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef FolhaDePagamentoFuncionarioBO As FolhaDePagamentoFuncionarioBO) Implements IFolhaDePagamentoFuncionarioDAL._alterar
        Dim ComandoSQL As Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With FolhaDePagamentoFuncionarioBO
            If Not .CdFolhaDePagamento = Nothing Then
                ComandoSQL.Parameters.Item("@Cd_FolhaDePagamento").Value = .CdFolhaDePagamento
            Else
                ComandoSQL.Parameters.Item("@Cd_FolhaDePagamento").Value = Convert.DBNull
            End If

            If Not .CdFuncionario = Nothing Then
                ComandoSQL.Parameters.Item("@Cd_Funcionario").Value = .CdFuncionario
            Else
                ComandoSQL.Parameters.Item("@Cd_Funcionario").Value = Convert.DBNull
            End If

            If Not .CdPessoaUsuaria = Nothing Then
                ComandoSQL.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                ComandoSQL.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If Not .CdVale = Nothing Then
                ComandoSQL.Parameters.Item("@Cd_Vale").Value = .CdVale
            Else
                ComandoSQL.Parameters.Item("@Cd_Vale").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                ComandoSQL.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                ComandoSQL.Parameters.Item("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If Not .NoContasAPagar = Nothing Then
                ComandoSQL.Parameters.Item("@No_ContasAPagar").Value = .NoContasAPagar
            Else
                ComandoSQL.Parameters.Item("@No_ContasAPagar").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlContaRecebida) Then
                ComandoSQL.Parameters.Item("@Vl_ContaRecebida").Value = .VlContaRecebida
            Else
                ComandoSQL.Parameters.Item("@Vl_ContaRecebida").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlDescontos) Then
                ComandoSQL.Parameters.Item("@Vl_Descontos").Value = .VlDescontos
            Else
                ComandoSQL.Parameters.Item("@Vl_Descontos").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlSalario) Then
                ComandoSQL.Parameters.Item("@Vl_Salario").Value = .VlSalario
            Else
                ComandoSQL.Parameters.Item("@Vl_Salario").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlSaldo) Then
                ComandoSQL.Parameters.Item("@Vl_Saldo").Value = .VlSaldo
            Else
                ComandoSQL.Parameters.Item("@Vl_Saldo").Value = Convert.DBNull
            End If

            If Not .CdTipoDocumentoDespesa = Nothing Then
                ComandoSQL.Parameters.Item("@Cd_TipoDocumentoDespesa").Value = .CdTipoDocumentoDespesa
            Else
                ComandoSQL.Parameters.Item("@Cd_TipoDocumentoDespesa").Value = Convert.DBNull
            End If

        End With
        Try
            ComandoSQL.ExecuteNonQuery()
        Catch exSQL As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(ComandoSQL, exSQL), exSQL)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the record identified by the three keys, filling the parameters declared by
    ''' _consultarComandoExcluir.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdFolhaDePagamento As Integer, ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer) Implements IFolhaDePagamentoFuncionarioDAL._excluir
        Dim ComandoSQL As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdFolhaDePagamento, CdFuncionario, CdPessoaUsuaria)
        With ComandoSQL
            ' Unlike the other methods, these keys are assigned with no zero check, so a 0 is sent
            ' as the integer 0 rather than NULL.
            .Parameters.Item("@Cd_FolhaDePagamento").Value = CdFolhaDePagamento
            .Parameters.Item("@Cd_Funcionario").Value = CdFuncionario
            .Parameters.Item("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        End With
        Try
            ComandoSQL.ExecuteNonQuery()
        Catch exSQL As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(ComandoSQL, exSQL), exSQL)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Reports whether the scalar query for the given keys returns a non-empty value; the filters
    ''' follow the same zero-means-absent rule as _obter.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdFolhaDePagamento As Integer, ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IFolhaDePagamentoFuncionarioDAL._existe
        Dim cmdTexto = FolhaDePagamentoFuncionarioDALSQL._existeSQLSelect(CdFolhaDePagamento, CdFuncionario, CdPessoaUsuaria)
        Dim ComandoSQL As New SqlCommand(cmdTexto, DirectCast(BDados.Conexao, SqlConnection))
        Dim result As String
        If Not CdFolhaDePagamento = Nothing Then
            With ComandoSQL
                .Parameters.Add("@CdFolhaDePagamento", SqlDbType.Int)
                .Parameters("@CdFolhaDePagamento").Value = CdFolhaDePagamento
            End With
        End If
        If Not CdFuncionario = Nothing Then
            With ComandoSQL
                .Parameters.Add("@CdFuncionario", SqlDbType.Int)
                .Parameters("@CdFuncionario").Value = CdFuncionario
            End With
        End If
        If Not CdPessoaUsuaria = Nothing Then
            With ComandoSQL
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            ' ExecuteScalar returns Nothing when the query yields no row, and Nothing compares
            ' equal to String.Empty in Visual Basic, so "no row" and "empty text" both lead to
            ' False.
            result = CType(ComandoSQL.ExecuteScalar, String)
            If result <> String.Empty Then
                Return True
            End If
            Return False
        Catch exSQL As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(ComandoSQL, exSQL), exSQL)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the single value produced by _consultarSQLSelectIdentificador as an Integer; with no
    ''' row, ExecuteScalar gives Nothing and CType turns that into 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IFolhaDePagamentoFuncionarioDAL._consultarIdentificador
        Dim cmdTexto = FolhaDePagamentoFuncionarioDALSQL._consultarSQLSelectIdentificador
        Dim ComandoSQL As New SqlCommand(cmdTexto, DirectCast(BDados.Conexao, SqlConnection))
        Try
            Return CType(ComandoSQL.ExecuteScalar, Integer)
        Catch exSQL As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(ComandoSQL, exSQL), exSQL)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads the stored checksum for one record by its keys, with the same optional-parameter rule
    ''' as the other lookups.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdFolhaDePagamento As Integer, ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements IFolhaDePagamentoFuncionarioDAL._obterNoCheckSum
        Dim cmdTexto = FolhaDePagamentoFuncionarioDALSQL._obterNoCheckSumSQLSelect(CdFolhaDePagamento, CdFuncionario, CdPessoaUsuaria)
        Dim ComandoSQL As New SqlCommand(cmdTexto, DirectCast(BDados.Conexao, SqlConnection))
        If Not CdFolhaDePagamento = Nothing Then
            With ComandoSQL
                .Parameters.Add("@CdFolhaDePagamento", SqlDbType.Int)
                .Parameters("@CdFolhaDePagamento").Value = CdFolhaDePagamento
            End With
        End If
        If Not CdFuncionario = Nothing Then
            With ComandoSQL
                .Parameters.Add("@CdFuncionario", SqlDbType.Int)
                .Parameters("@CdFuncionario").Value = CdFuncionario
            End With
        End If
        If Not CdPessoaUsuaria = Nothing Then
            With ComandoSQL
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            ' A NULL checksum column comes back as DBNull and is reported as 0; any other value is
            ' converted with CType and throws if it cannot become an Integer.
            If IsDBNull(ComandoSQL.ExecuteScalar) Then
                Return 0
            Else
                Return CType(ComandoSQL.ExecuteScalar, Integer)
            End If
        Catch exSQL As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(ComandoSQL, exSQL), exSQL)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Recomputes the checksum of one record on the server; only the three key fields of the
    ''' business object are sent, and a key of 0 is sent as NULL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef FolhaDePagamentoFuncionarioBO As FolhaDePagamentoFuncionarioBO) Implements IFolhaDePagamentoFuncionarioDAL._atualizarCheckSumDeRegistroPAF
        Dim ComandoSQL As Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With FolhaDePagamentoFuncionarioBO
            If Not .CdFolhaDePagamento = Nothing Then
                ComandoSQL.Parameters.Item("@Cd_FolhaDePagamento").Value = .CdFolhaDePagamento
            Else
                ComandoSQL.Parameters.Item("@Cd_FolhaDePagamento").Value = Convert.DBNull
            End If

            If Not .CdFuncionario = Nothing Then
                ComandoSQL.Parameters.Item("@Cd_Funcionario").Value = .CdFuncionario
            Else
                ComandoSQL.Parameters.Item("@Cd_Funcionario").Value = Convert.DBNull
            End If

            If Not .CdPessoaUsuaria = Nothing Then
                ComandoSQL.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                ComandoSQL.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

        End With
        Try
            ComandoSQL.ExecuteNonQuery()
        Catch exSQL As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(ComandoSQL, exSQL), exSQL)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-wide checksum update; it takes no parameters, so the SQL text alone decides
    ''' which rows are affected.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IFolhaDePagamentoFuncionarioDAL._atualizarCheckSumDeTabelaPAF
        Dim ComandoSQL As Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            ComandoSQL.ExecuteNonQuery()
        Catch exSQL As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(ComandoSQL, exSQL), exSQL)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the validation query's scalar equals 0; any other value leaves result
    ''' at False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IFolhaDePagamentoFuncionarioDAL._validarCheckSumDeTabelaPAF
        Dim cmdTexto = FolhaDePagamentoFuncionarioDALSQL._selectValidarCheckSumDeTabelaPAFSQL
        Dim ComandoSQL As New SqlCommand(cmdTexto, DirectCast(BDados.Conexao, SqlConnection))
        Dim result As Boolean = False
        Try
            ' ExecuteScalar returns Object, so this comparison with 0 is resolved at run time by
            ' Visual Basic late binding rather than as a typed Integer comparison.
            If ComandoSQL.ExecuteScalar = 0 Then
                result = True
            End If
            Return result
        Catch exSQL As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(ComandoSQL, exSQL), exSQL)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validates one record's checksum the same way as the table check: True when the scalar equals
    ''' 0, otherwise the default False of result.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef FolhaDePagamentoFuncionarioBO As FolhaDePagamentoFuncionarioBO) As Boolean Implements IFolhaDePagamentoFuncionarioDAL._validarCheckSumDeRegistroPAF
        Dim cmdTexto = FolhaDePagamentoFuncionarioDALSQL._selectValidarCheckSumDeRegistroPAFSQL
        Dim ComandoSQL As New SqlCommand(cmdTexto, DirectCast(BDados.Conexao, SqlConnection))
        Dim result As Boolean
        With FolhaDePagamentoFuncionarioBO
            If Not .CdFolhaDePagamento = Nothing Then
                ' These parameters use the underscored names (@Cd_FolhaDePagamento) of the write
                ' commands, not the @CdFolhaDePagamento form of the lookups, and are added only
                ' for non-zero keys, so the SQL text must use the same names.
                ComandoSQL.Parameters.Add("@Cd_FolhaDePagamento", SqlDbType.Int).Value = .CdFolhaDePagamento
            End If

            If Not .CdFuncionario = Nothing Then
                ComandoSQL.Parameters.Add("@Cd_Funcionario", SqlDbType.Int).Value = .CdFuncionario
            End If

            If Not .CdPessoaUsuaria = Nothing Then
                ComandoSQL.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int).Value = .CdPessoaUsuaria
            End If

        End With
        Try
            If ComandoSQL.ExecuteScalar = 0 Then
                result = True
            End If
            Return result
        Catch exSQL As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(ComandoSQL, exSQL), exSQL)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _retirarValeOuContaAPagarDaFolhaDePagamentoFuncionario(ByRef BDados As BancoDeDados,
                                                                    ByRef CdPessoaUsuaria As Integer,
                                                                    Optional ByVal CdVale As Integer = Nothing,
                                                                    Optional ByVal NoContasAPagar As Integer = Nothing) As Object Implements IFolhaDePagamentoFuncionarioDAL._retirarValeOuContaAPagarDaFolhaDePagamentoFuncionario
        ' The text depends on which of the three arguments are non-zero, matching the parameters
        ' added just after.
        Dim cmdTexto As String = FolhaDePagamentoFuncionarioDALSQL._retirarValeOuContaAPagarDaFolhaDePagamentoFuncionarioSQLSelect(CdPessoaUsuaria, CdVale, NoContasAPagar)
        Dim ComandoSQL As New SqlCommand(cmdTexto, DirectCast(BDados.Conexao, SqlConnection))

        If Not CdPessoaUsuaria = Nothing Then
            With ComandoSQL
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If Not CdVale = Nothing Then
            With ComandoSQL
                .Parameters.Add("@CdVale", SqlDbType.Int)
                .Parameters("@CdVale").Value = CdVale
            End With
        End If
        If Not NoContasAPagar = Nothing Then
            With ComandoSQL
                .Parameters.Add("@NoContasAPagar", SqlDbType.Int)
                .Parameters("@NoContasAPagar").Value = NoContasAPagar
            End With
        End If
        Try
            ComandoSQL.ExecuteNonQuery()
        Catch exSQL As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(ComandoSQL, exSQL), exSQL)
        Catch ex As Exception
            Throw ex
        End Try
        Return _retirarValeOuContaAPagarDaFolhaDePagamentoFuncionario
    End Function

    ''' <summary>
    ''' Builds the insert command with all eleven parameters declared and no values set; _incluir
    ''' fills every one before running it.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim cmdTexto = FolhaDePagamentoFuncionarioDALSQL._consultarSQLInsert()
        Dim ComandoSQL As New SqlCommand(cmdTexto, DirectCast(conexao, SqlConnection))
        ' This Add overload takes a name, type, size and source column; the source column links
        ' the parameter to a DataTable column for data adapters, while the methods here set Value
        ' directly.
        ComandoSQL.Parameters.Add("@Cd_FolhaDePagamento", SqlDbType.Int, 10, "Cd_FolhaDePagamento")
        ComandoSQL.Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
        ComandoSQL.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ComandoSQL.Parameters.Add("@Cd_Vale", SqlDbType.Int, 10, "Cd_Vale")
        ComandoSQL.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        ComandoSQL.Parameters.Add("@No_ContasAPagar", SqlDbType.Int, 10, "No_ContasAPagar")
        ComandoSQL.Parameters.Add("@Vl_ContaRecebida", SqlDbType.Decimal, 15, "Vl_ContaRecebida")
        ComandoSQL.Parameters.Add("@Vl_Descontos", SqlDbType.Decimal, 15, "Vl_Descontos")
        ComandoSQL.Parameters.Add("@Vl_Salario", SqlDbType.Decimal, 15, "Vl_Salario")
        ComandoSQL.Parameters.Add("@Vl_Saldo", SqlDbType.Decimal, 15, "Vl_Saldo")
        ComandoSQL.Parameters.Add("@Cd_TipoDocumentoDespesa", SqlDbType.Int, 10, "Cd_TipoDocumentoDespesa")
        Return ComandoSQL
    End Function

    ''' <summary>
    ''' Builds the update command with the same eleven parameters as the insert; _alterar fills
    ''' every one before running it.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim cmdTexto = FolhaDePagamentoFuncionarioDALSQL._consultarSQLUpdate()
        Dim ComandoSQL As New SqlCommand(cmdTexto, DirectCast(conexao, SqlConnection))
        ComandoSQL.Parameters.Add("@Cd_FolhaDePagamento", SqlDbType.Int, 10, "Cd_FolhaDePagamento")
        ComandoSQL.Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
        ComandoSQL.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ComandoSQL.Parameters.Add("@Cd_Vale", SqlDbType.Int, 10, "Cd_Vale")
        ComandoSQL.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        ComandoSQL.Parameters.Add("@No_ContasAPagar", SqlDbType.Int, 10, "No_ContasAPagar")
        ComandoSQL.Parameters.Add("@Vl_ContaRecebida", SqlDbType.Decimal, 15, "Vl_ContaRecebida")
        ComandoSQL.Parameters.Add("@Vl_Descontos", SqlDbType.Decimal, 15, "Vl_Descontos")
        ComandoSQL.Parameters.Add("@Vl_Salario", SqlDbType.Decimal, 15, "Vl_Salario")
        ComandoSQL.Parameters.Add("@Vl_Saldo", SqlDbType.Decimal, 15, "Vl_Saldo")
        ComandoSQL.Parameters.Add("@Cd_TipoDocumentoDespesa", SqlDbType.Int, 10, "Cd_TipoDocumentoDespesa")
        Return ComandoSQL
    End Function

    ''' <summary>
    ''' Builds the delete command with the three key parameters declared; the key arguments are not
    ''' read here, and the values are set by _excluir.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdFolhaDePagamento As Integer, ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer) As Common.DbCommand
        Dim cmdTexto = FolhaDePagamentoFuncionarioDALSQL._consultarSQLDelete()
        Dim ComandoSQL As New SqlCommand(cmdTexto, DirectCast(conexao, SqlConnection))
        With ComandoSQL
            .Parameters.Add("@Cd_FolhaDePagamento", SqlDbType.Int, 10, "Cd_FolhaDePagamento")
            .Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        End With
        Return ComandoSQL
    End Function

    ''' <summary>
    ''' Builds the per-record checksum update with the three key parameters that
    ''' _atualizarCheckSumDeRegistroPAF fills.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim cmdTexto = FolhaDePagamentoFuncionarioDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim ComandoSQL As New SqlCommand(cmdTexto, DirectCast(conexao, SqlConnection))
        ComandoSQL.Parameters.Add("@Cd_FolhaDePagamento", SqlDbType.Int, 10, "Cd_FolhaDePagamento")
        ComandoSQL.Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
        ComandoSQL.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Return ComandoSQL
    End Function

    ''' <summary>
    ''' Builds the table-wide checksum update, which needs no parameters.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim cmdTexto = FolhaDePagamentoFuncionarioDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim ComandoSQL As New SqlCommand(cmdTexto, DirectCast(conexao, SqlConnection))
        Return ComandoSQL
    End Function

End Class
