' Data access for rows that link an abastecimento and a pessoa usuária to a desconto fidelidade
' administradora, using SQL Server through ADO.NET. The SQL text comes from
' DescontoFidelidadeAdministradoraAbastecimentoDALSQL, and this class only adds parameters, runs
' the command on BDados.Conexao and returns the result. The query methods add a parameter only for
' a non-zero key, while the write methods fill a fixed parameter set built by the private command
' builders at the end. Every method turns a SqlException into an ExecuteSqlException whose message
' combines the command and its parameters with the database error.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

Public Class DescontoFidelidadeAdministradoraAbastecimentoDALSqlServer
    Implements IDescontoFidelidadeAdministradoraAbastecimentoDAL

    ''' <summary>
    ''' The SQL builder gets the same three keys, and a parameter is added only for a non-zero key,
    ''' so the text it returns must reference exactly those parameters. Passing 0 for a key leaves
    ''' it out. The open reader is returned to the caller, who must close it before issuing another
    ''' command on the same connection.
    ''' </summary>
    Private Overloads Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdAbastecimento As Integer = 0, Optional ByVal CdDescontoFidelidadeAdministradora As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As Common.DbDataReader Implements IDescontoFidelidadeAdministradoraAbastecimentoDAL._consultar
        Dim sql As String = DescontoFidelidadeAdministradoraAbastecimentoDALSQL._consultarSQLSelect(CdAbastecimento, CdDescontoFidelidadeAdministradora, CdPessoaUsuaria)
        Dim cmd As SqlCommand = New SqlCommand(sql, BDados.Conexao)
        If CdAbastecimento <> 0 Then
            With cmd
                .Parameters.Add("@CdAbastecimento", SqlDbType.Int)
                .Parameters.Item("@CdAbastecimento").Value = CdAbastecimento
            End With
        End If
        If CdDescontoFidelidadeAdministradora <> 0 Then
            With cmd
                .Parameters.Add("@CdDescontoFidelidadeAdministradora", SqlDbType.Int)
                .Parameters.Item("@CdDescontoFidelidadeAdministradora").Value = CdDescontoFidelidadeAdministradora
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' ParaString.MergeSqlEParametro receives the failed command, so the wrapped message can
        ' show the parameter values that caused the error.
        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as _consultar but with only the abastecimento and pessoa usuária keys, and it
    ''' uses the _obter SQL text. The reader is likewise left open for the caller.
    ''' </summary>
    Private Overloads Function _obter(ByRef BDados As BancoDeDados, ByRef CdAbastecimento As Integer, ByRef CdPessoaUsuaria As Integer) As Common.DbDataReader Implements IDescontoFidelidadeAdministradoraAbastecimentoDAL._obter
        Dim sql As String = DescontoFidelidadeAdministradoraAbastecimentoDALSQL._obterSQLSelect(CdAbastecimento, CdPessoaUsuaria)
        Dim cmd As SqlCommand = New SqlCommand(sql, BDados.Conexao)
        If CdAbastecimento <> 0 Then
            With cmd
                .Parameters.Add("@CdAbastecimento", SqlDbType.Int)
                .Parameters.Item("@CdAbastecimento").Value = CdAbastecimento
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The insert command arrives with all four parameters declared and no values, and every one
    ''' must get a value here before execution. A key equal to Nothing (zero for a numeric property)
    ''' is sent as DBNull, so CdAbastecimento = 0 inserts NULL rather than 0.
    ''' </summary>
    Private Overloads Sub _incluir(ByRef BDados As BancoDeDados, ByRef DescontoFidelidadeAdministradoraAbastecimentoBO As DescontoFidelidadeAdministradoraAbastecimentoBO) Implements IDescontoFidelidadeAdministradoraAbastecimentoDAL._incluir
        Dim cmd As Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With DescontoFidelidadeAdministradoraAbastecimentoBO
            If .CdAbastecimento <> Nothing Then
                cmd.Parameters.Item("@Cd_Abastecimento").Value = .CdAbastecimento
            Else
                cmd.Parameters.Item("@Cd_Abastecimento").Value = Convert.DBNull
            End If

            If .CdDescontoFidelidadeAdministradora <> Nothing Then
                cmd.Parameters.Item("@Cd_DescontoFidelidadeAdministradora").Value = .CdDescontoFidelidadeAdministradora
            Else
                cmd.Parameters.Item("@Cd_DescontoFidelidadeAdministradora").Value = Convert.DBNull
            End If

            If .CdPessoaUsuaria <> Nothing Then
                cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            ' The discount value is tested with IsDBNull instead of Nothing, so a value of zero is
            ' stored as 0, not NULL.
            If Not IsDBNull(.VlDescontoPorUnidade) Then
                cmd.Parameters.Item("@Vl_DescontoPorUnidade").Value = .VlDescontoPorUnidade
            Else
                cmd.Parameters.Item("@Vl_DescontoPorUnidade").Value = Convert.DBNull
            End If

        End With
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Fills the same four parameters with the same NULL rules as _incluir, then runs the update
    ''' text. Which parameters act as keys and which as new values is decided by that SQL text.
    ''' </summary>
    Private Overloads Sub _alterar(ByRef BDados As BancoDeDados, ByRef DescontoFidelidadeAdministradoraAbastecimentoBO As DescontoFidelidadeAdministradoraAbastecimentoBO) Implements IDescontoFidelidadeAdministradoraAbastecimentoDAL._alterar
        Dim cmd As Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With DescontoFidelidadeAdministradoraAbastecimentoBO
            If .CdAbastecimento <> Nothing Then
                cmd.Parameters.Item("@Cd_Abastecimento").Value = .CdAbastecimento
            Else
                cmd.Parameters.Item("@Cd_Abastecimento").Value = Convert.DBNull
            End If

            If .CdDescontoFidelidadeAdministradora <> Nothing Then
                cmd.Parameters.Item("@Cd_DescontoFidelidadeAdministradora").Value = .CdDescontoFidelidadeAdministradora
            Else
                cmd.Parameters.Item("@Cd_DescontoFidelidadeAdministradora").Value = Convert.DBNull
            End If

            If .CdPessoaUsuaria <> Nothing Then
                cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlDescontoPorUnidade) Then
                cmd.Parameters.Item("@Vl_DescontoPorUnidade").Value = .VlDescontoPorUnidade
            Else
                cmd.Parameters.Item("@Vl_DescontoPorUnidade").Value = Convert.DBNull
            End If

        End With
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the query methods, both keys are always assigned, so a zero key is sent as 0 rather
    ''' than being left out. The keys passed to _consultarComandoExcluir do not change the command
    ''' it builds.
    ''' </summary>
    Private Overloads Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdAbastecimento As Integer, ByRef CdPessoaUsuaria As Integer) Implements IDescontoFidelidadeAdministradoraAbastecimentoDAL._excluir
        Dim cmd As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdAbastecimento, CdPessoaUsuaria)
        cmd.Parameters.Item("@Cd_Abastecimento").Value = CdAbastecimento
        cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Parameters follow the same non-zero rule as _consultar, matching the text built from the
    ''' same keys.
    ''' </summary>
    Private Overloads Function _existe(ByRef BDados As BancoDeDados, ByRef CdAbastecimento As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IDescontoFidelidadeAdministradoraAbastecimentoDAL._existe
        Dim sql As String = DescontoFidelidadeAdministradoraAbastecimentoDALSQL._existeSQLSelect(CdAbastecimento, CdPessoaUsuaria)
        Dim cmd As SqlCommand = New SqlCommand(sql, BDados.Conexao)
        If CdAbastecimento <> 0 Then
            With cmd
                .Parameters.Add("@CdAbastecimento", SqlDbType.Int)
                .Parameters.Item("@CdAbastecimento").Value = CdAbastecimento
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            ' With no matching row, ExecuteScalar returns Nothing. CStr keeps it Nothing, and VB
            ' string equality treats Nothing as equal to String.Empty, so the method returns
            ' False. Any non-empty first column in the first row gives True.
            Dim qtdLinhas As String = CStr(cmd.ExecuteScalar())
            If qtdLinhas = String.Empty Then
                Return False
            Else
                Return True
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Runs the parameterless identifier query and converts its single scalar with CInt, so a
    ''' non-numeric result raises a conversion error that the general Catch rethrows.
    ''' </summary>
    Private Overloads Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IDescontoFidelidadeAdministradoraAbastecimentoDAL._consultarIdentificador
        Dim sql As String = DescontoFidelidadeAdministradoraAbastecimentoDALSQL._consultarSQLSelectIdentificador()
        Dim cmd As SqlCommand = New SqlCommand(sql, BDados.Conexao)
        Try
            Return CInt(cmd.ExecuteScalar())
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns an Integer from the checksum query for the given keys, built and parameterised like
    ''' _existe.
    ''' </summary>
    Private Overloads Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdAbastecimento As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements IDescontoFidelidadeAdministradoraAbastecimentoDAL._obterNoCheckSum
        Dim sql As String = DescontoFidelidadeAdministradoraAbastecimentoDALSQL._obterNoCheckSumSQLSelect(CdAbastecimento, CdPessoaUsuaria)
        Dim cmd As SqlCommand = New SqlCommand(sql, BDados.Conexao)
        If CdAbastecimento <> 0 Then
            With cmd
                .Parameters.Add("@CdAbastecimento", SqlDbType.Int)
                .Parameters.Item("@CdAbastecimento").Value = CdAbastecimento
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            ' The query is executed twice, once for the DBNull test and once for the conversion,
            ' so the returned value comes from the second execution. A DBNull result returns
            ' Nothing, which for Integer is 0. No row at all also gives 0, because
            ' IsDBNull(Nothing) is False and CInt(Nothing) is 0.
            If IsDBNull(cmd.ExecuteScalar()) = True Then
                Return Nothing
            Else
                Return CInt(cmd.ExecuteScalar())
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#Region "Comandos Utilizados Nos Métodos"

    ''' <summary>
    ''' Declares each parameter with type, size and source column name but no value. _incluir must
    ''' set all four values, or execution fails for a missing value. The source column names only
    ''' matter if the command is used with a data adapter.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String = DescontoFidelidadeAdministradoraAbastecimentoDALSQL._consultarSQLInsert()
        Dim cmd As New SqlCommand(sql, conexao)
        cmd.Parameters.Add("@Cd_Abastecimento", SqlDbType.Int, 10, "Cd_Abastecimento")
        cmd.Parameters.Add("@Cd_DescontoFidelidadeAdministradora", SqlDbType.Int, 10, "Cd_DescontoFidelidadeAdministradora")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ' The 15 passed for the Decimal parameter is its size, while precision and scale stay at
        ' their defaults.
        cmd.Parameters.Add("@Vl_DescontoPorUnidade", SqlDbType.Decimal, 15, "Vl_DescontoPorUnidade")

        Return cmd
    End Function

    ''' <summary>
    ''' Declares the same four parameters as the insert builder, so _alterar can fill them with
    ''' identical code.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String = DescontoFidelidadeAdministradoraAbastecimentoDALSQL._consultarSQLUpdate()
        Dim cmd As New SqlCommand(sql, conexao)
        cmd.Parameters.Add("@Cd_Abastecimento", SqlDbType.Int, 10, "Cd_Abastecimento")
        cmd.Parameters.Add("@Cd_DescontoFidelidadeAdministradora", SqlDbType.Int, 10, "Cd_DescontoFidelidadeAdministradora")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Vl_DescontoPorUnidade", SqlDbType.Decimal, 15, "Vl_DescontoPorUnidade")

        Return cmd
    End Function

    ''' <summary>
    ''' Only the two key parameters are declared, and the CdAbastecimento and CdPessoaUsuaria
    ''' arguments are not read here. _excluir assigns their values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdAbastecimento As Integer, ByRef CdPessoaUsuaria As Integer) As Common.DbCommand
        Dim sql As String = DescontoFidelidadeAdministradoraAbastecimentoDALSQL._consultarSQLDelete()
        Dim cmd As New SqlCommand(sql, conexao)
        cmd.Parameters.Add("@Cd_Abastecimento", SqlDbType.Int, 10, "Cd_Abastecimento")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Return cmd
    End Function

#End Region

End Class
