' Runs the payment-to-bank-account-entry table's SQL against SQL Server for the interface's
' lookups, insert, update, delete, existence check, checksum work and management-account entries.
' Each method gets its SQL text from PagamentoPorLanCcBancariaDALSQL and builds a SqlCommand on
' BDados.Conexao. It binds typed Int or Bit parameters and runs the command once with
' ExecuteReader, ExecuteNonQuery or ExecuteScalar; _obterNoCheckSum is the exception and runs it
' twice. All members are Private, so callers reach the interface methods only through an
' IPagamentoPorLanCcBancariaDAL reference. Nearly every method turns a SqlException into an
' ExecuteSqlException that carries the command details; _validarCheckSumDeRegistroPAF does not.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

Public Class PagamentoPorLanCcBancariaDALSqlServer
    Implements IPagamentoPorLanCcBancariaDAL
    ''' <summary>
    ''' Filtered read of the table. The three keys are optional, and a key left at its default of 0
    ''' is not bound as a parameter.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPagamento As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoLanCcBancaria As Integer = 0) As DbDataReader Implements IPagamentoPorLanCcBancariaDAL._consultar
        Dim SQL As String
        Dim cmd As SqlCommand

        ' The builder gets the same three values. For any key passed as 0, its text must not
        ' mention that parameter, or SQL Server rejects the undeclared variable at execution.
        SQL = PagamentoPorLanCcBancariaDALSQL._consultarSQLSelect(CdPagamento, CdPessoaUsuaria, NoLanCcBancaria)
        cmd = New SqlCommand(SQL, BDados.Conexao)
        ' For an Integer, "<> Nothing" means "<> 0". So 0 means "no filter", and a real key value
        ' of 0 can never be searched for.
        If CdPagamento <> Nothing Then
            With cmd
                .Parameters.Add("@CdPagamento", SqlDbType.Int)
                .Parameters("@CdPagamento").Value = CdPagamento
            End With
        End If
        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoLanCcBancaria <> Nothing Then
            With cmd
                .Parameters.Add("@NoLanCcBancaria", SqlDbType.Int)
                .Parameters("@NoLanCcBancaria").Value = NoLanCcBancaria
            End With
        End If
        Try
            ' The reader is returned still open, so the caller owns it and must close it. While it
            ' is open, the connection cannot run another command unless the connection allows
            ' multiple active result sets.
            Dim reader As SqlDataReader = cmd.ExecuteReader()
            _consultar = reader

        Catch ex As SqlException
            ' The SqlException is kept as the inner exception. The new message comes from
            ' Conversor.ParaString.MergeSqlEParametro, which is given the command and the error.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Same binding and reader ownership as _consultar, but the SQL comes from _obterSQLSelect and
    ''' all three keys must be supplied. ByRef has no visible effect because no argument is
    ''' reassigned.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoLanCcBancaria As Integer) As DbDataReader Implements IPagamentoPorLanCcBancariaDAL._obter
        Dim SQL As String
        Dim cmd As SqlCommand

        SQL = PagamentoPorLanCcBancariaDALSQL._obterSQLSelect(CdPagamento, CdPessoaUsuaria, NoLanCcBancaria)
        cmd = New SqlCommand(SQL, BDados.Conexao)
        If CdPagamento <> Nothing Then
            With cmd
                .Parameters.Add("@CdPagamento", SqlDbType.Int)
                .Parameters("@CdPagamento").Value = CdPagamento
            End With
        End If
        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoLanCcBancaria <> Nothing Then
            With cmd
                .Parameters.Add("@NoLanCcBancaria", SqlDbType.Int)
                .Parameters("@NoLanCcBancaria").Value = NoLanCcBancaria
            End With
        End If
        Try
            Dim reader As SqlDataReader = cmd.ExecuteReader()
            _obter = reader

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Inserts one row from the business object. The command and its four parameter declarations
    ''' come from _consultarComandoIncluir, and the values are filled in here.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef PagamentoPorLanCcBancariaBO As PagamentoPorLanCcBancariaBO) Implements IPagamentoPorLanCcBancariaDAL._incluir
        Dim cmd As DbCommand
        ' The insert parameters use underscored names (@Cd_Pagamento). The select filters use
        ' @CdPagamento, so the two naming schemes must not be mixed.
        cmd = (Me._consultarComandoIncluir(BDados.Conexao))
        With PagamentoPorLanCcBancariaBO
            ' A zero key is stored as SQL NULL rather than 0. For example, CdPagamento = 0 writes
            ' NULL to Cd_Pagamento.
            If (.CdPagamento <> Nothing) Then
                cmd.Parameters("@Cd_Pagamento").Value = .CdPagamento
            Else
                cmd.Parameters("@Cd_Pagamento").Value = Convert.DBNull
            End If
            If (.CdPessoaUsuaria <> Nothing) Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' IcSincronizado is passed through unchanged unless it is DBNull. A value of False is
            ' still written as bit 0, not NULL.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If (.NoLanCcBancaria <> Nothing) Then
                cmd.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria
            Else
                cmd.Parameters("@No_LanCcBancaria").Value = Convert.DBNull
            End If
        End With
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Update that binds values exactly as _incluir does: zero keys become NULL and IcSincronizado
    ''' passes through. Which columns the UPDATE matches on is set entirely by _consultarSQLUpdate.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef PagamentoPorLanCcBancariaBO As PagamentoPorLanCcBancariaBO) Implements IPagamentoPorLanCcBancariaDAL._alterar
        Dim cmd As DbCommand
        cmd = (Me._consultarComandoAtualizar(BDados.Conexao))
        With PagamentoPorLanCcBancariaBO
            If (.CdPagamento <> Nothing) Then
                cmd.Parameters("@Cd_Pagamento").Value = .CdPagamento
            Else
                cmd.Parameters("@Cd_Pagamento").Value = Convert.DBNull
            End If
            If (.CdPessoaUsuaria <> Nothing) Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If (.NoLanCcBancaria <> Nothing) Then
                cmd.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria
            Else
                cmd.Parameters("@No_LanCcBancaria").Value = Convert.DBNull
            End If
        End With
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Delete by full key. Unlike _incluir and _alterar, the integers are bound as given, so a 0
    ''' key is sent as 0 and not as NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoLanCcBancaria As Integer) Implements IPagamentoPorLanCcBancariaDAL._excluir
        Dim cmd As DbCommand
        ' The helper only declares the three parameters, and their values are set just below. The
        ' names must match those in _consultarSQLDelete.
        cmd = (Me._consultarComandoExcluir(BDados.Conexao, CdPagamento, CdPessoaUsuaria, NoLanCcBancaria))
        With cmd
            .Parameters("@Cd_Pagamento").Value = CdPagamento
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@No_LanCcBancaria").Value = NoLanCcBancaria
        End With
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Reports whether the existence query returns a non-empty first value. The optional-filter
    ''' binding works as in _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoLanCcBancaria As Integer) As Boolean Implements IPagamentoPorLanCcBancariaDAL._existe
        Dim SQL As String
        Dim cmd As SqlCommand
        Dim resultado As String

        SQL = PagamentoPorLanCcBancariaDALSQL._existeSQLSelect(CdPagamento, CdPessoaUsuaria, NoLanCcBancaria)
        cmd = New SqlCommand(SQL, BDados.Conexao)
        If CdPagamento <> Nothing Then
            With cmd
                .Parameters.Add("@CdPagamento", SqlDbType.Int)
                .Parameters("@CdPagamento").Value = CdPagamento
            End With
        End If
        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoLanCcBancaria <> Nothing Then
            With cmd
                .Parameters.Add("@NoLanCcBancaria", SqlDbType.Int)
                .Parameters("@NoLanCcBancaria").Value = NoLanCcBancaria
            End With
        End If
        Try
            ' If no row comes back, ExecuteScalar gives Nothing, and VB compares Nothing equal to
            ' String.Empty, so the result is False. A numeric first column such as 5 becomes "5",
            ' which gives True.
            resultado = CType(cmd.ExecuteScalar(), String)
            If resultado <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Reads a single integer (the builder name suggests an identifier) with an unparameterised
    ''' query.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IPagamentoPorLanCcBancariaDAL._consultarIdentificador
        Dim SQL As String
        Dim cmd As SqlCommand

        SQL = PagamentoPorLanCcBancariaDALSQL._consultarSQLSelectIdentificador()
        cmd = New SqlCommand(SQL, BDados.Conexao)
        Try
            ' The object result is converted to Integer implicitly, so an empty result (Nothing)
            ' returns 0.
            Return cmd.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns the stored checksum for one row, using the same optional-filter binding as
    ''' _consultar.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoLanCcBancaria As Integer) As Integer Implements IPagamentoPorLanCcBancariaDAL._obterNoCheckSum
        Dim SQL As String
        Dim cmd As SqlCommand

        SQL = PagamentoPorLanCcBancariaDALSQL._obterNoCheckSumSQLSelect(CdPagamento, CdPessoaUsuaria, NoLanCcBancaria)
        cmd = New SqlCommand(SQL, BDados.Conexao)
        If CdPagamento <> Nothing Then
            With cmd
                .Parameters.Add("@CdPagamento", SqlDbType.Int)
                .Parameters("@CdPagamento").Value = CdPagamento
            End With
        End If
        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoLanCcBancaria <> Nothing Then
            With cmd
                .Parameters.Add("@NoLanCcBancaria", SqlDbType.Int)
                .Parameters("@NoLanCcBancaria").Value = NoLanCcBancaria
            End With
        End If
        Try
            ' The query runs once to test for NULL and again to read the value. Both NULL and "no
            ' row" (Nothing converts to 0) come back as 0.
            If (IsDBNull(cmd.ExecuteScalar())) Then Return 0
            Return cmd.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Recomputes the checksum of one row. Zero keys are bound as NULL, as in _incluir, and the
    ''' statement text comes from _selectUpDateCheckSumDeRegistroPAFSQL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PagamentoPorLanCcBancariaBO As PagamentoPorLanCcBancariaBO) Implements IPagamentoPorLanCcBancariaDAL._atualizarCheckSumDeRegistroPAF
        Dim cmd As DbCommand
        cmd = Me._obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With PagamentoPorLanCcBancariaBO
            If (.CdPagamento <> Nothing) Then
                cmd.Parameters("@Cd_Pagamento").Value = .CdPagamento
            Else
                cmd.Parameters("@Cd_Pagamento").Value = Convert.DBNull
            End If
            If (.CdPessoaUsuaria <> Nothing) Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If (.NoLanCcBancaria <> Nothing) Then
                cmd.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria
            Else
                cmd.Parameters("@No_LanCcBancaria").Value = Convert.DBNull
            End If
        End With
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes the table-level checksum using a command that has no parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IPagamentoPorLanCcBancariaDAL._atualizarCheckSumDeTabelaPAF
        Dim cmd As DbCommand

        cmd = Me._obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-checksum validation query and interprets its scalar result.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IPagamentoPorLanCcBancariaDAL._validarCheckSumDeTabelaPAF
        Dim SQL As String
        Dim cmd As SqlCommand
        Dim ret As Boolean = False

        SQL = PagamentoPorLanCcBancariaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        cmd = New SqlCommand(SQL, BDados.Conexao)

        Try
            ' Only a scalar equal to 0 gives True. For example, 0 returns True and 3 returns
            ' False.
            If (cmd.ExecuteScalar() = 0) Then ret = True
            Return ret
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Checks one row's checksum. Zero keys are bound as NULL, the same way
    ''' _atualizarCheckSumDeRegistroPAF binds them when it writes the checksum.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PagamentoPorLanCcBancariaBO As PagamentoPorLanCcBancariaBO) As Boolean Implements IPagamentoPorLanCcBancariaDAL._validarCheckSumDeRegistroPAF
        Dim SQL As String
        Dim cmd As SqlCommand
        Dim ret As Boolean

        SQL = PagamentoPorLanCcBancariaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        cmd = New SqlCommand(SQL, BDados.Conexao)
        With cmd
            ' The parameters are declared inline rather than through a helper. The names must
            ' match those in _selectValidarCheckSumDeRegistroPAFSQL.
            .Parameters.Add("@Cd_Pagamento", System.Data.SqlDbType.Int, 10, "Cd_Pagamento")
            .Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@No_LanCcBancaria", System.Data.SqlDbType.Int, 10, "No_LanCcBancaria")
        End With
        With PagamentoPorLanCcBancariaBO
            If (.CdPagamento <> Nothing) Then
                cmd.Parameters("@Cd_Pagamento").Value = .CdPagamento
            Else
                cmd.Parameters("@Cd_Pagamento").Value = Convert.DBNull
            End If
            If (.CdPessoaUsuaria <> Nothing) Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If (.NoLanCcBancaria <> Nothing) Then
                cmd.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria
            Else
                cmd.Parameters("@No_LanCcBancaria").Value = Convert.DBNull
            End If
        End With
        ' This call is outside any Try, so a SqlException reaches the caller unwrapped, unlike in
        ' the other methods. As in the table check, a scalar of 0 means True.
        If (cmd.ExecuteScalar() = 0) Then ret = True
        Return ret
    End Function

    ''' <summary>
    ''' Inserts management-account entries for a user and payment, using SQL from
    ''' _incluirLancamentoContaGerencialSQL. A zero argument is left unbound, as in _consultar.
    ''' </summary>
    Private Sub _incluirLancamentoContaGerencial(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdPagamento As Integer) Implements IPagamentoPorLanCcBancariaDAL._incluirLancamentoContaGerencial
        Dim SQL As String
        Dim cmd As SqlCommand

        SQL = PagamentoPorLanCcBancariaDALSQL._incluirLancamentoContaGerencialSQL()
        cmd = New SqlCommand(SQL, BDados.Conexao)
        ' Parameters are matched by name, so adding @CdPessoaUsuaria before @CdPagamento does not
        ' depend on their order in the SQL text.
        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdPagamento <> Nothing Then
            With cmd
                .Parameters.Add("@CdPagamento", SqlDbType.Int)
                .Parameters("@CdPagamento").Value = CdPagamento
            End With
        End If
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns a Decimal total of management-account entries for a user and payment. A zero
    ''' argument is left unbound.
    ''' </summary>
    Private Function _consultarSomarLancamentoContaGerencial(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdPagamento As Integer) As Decimal Implements IPagamentoPorLanCcBancariaDAL._consultarSomarLancamentoContaGerencial
        Dim SQL As String
        Dim cmd As SqlCommand

        SQL = PagamentoPorLanCcBancariaDALSQL._SomarLancamentoContaGerencialSQL()
        cmd = New SqlCommand(SQL, BDados.Conexao)
        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdPagamento <> Nothing Then
            With cmd
                .Parameters.Add("@CdPagamento", SqlDbType.Int)
                .Parameters("@CdPagamento").Value = CdPagamento
            End With
        End If
        Try
            ' The scalar is converted to Decimal implicitly, so an empty result (Nothing) returns
            ' 0D.
            Return cmd.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Deletes the management-account entries matched by the user and payment keys. The binding
    ''' matches _incluirLancamentoContaGerencial.
    ''' </summary>
    Private Sub _excluirLancamentoContaGerencial(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdPagamento As Integer) Implements IPagamentoPorLanCcBancariaDAL._excluirLancamentoContaGerencial
        Dim SQL As String
        Dim cmd As SqlCommand

        SQL = PagamentoPorLanCcBancariaDALSQL._excluirLancamentoContaGerencialSQL()
        cmd = New SqlCommand(SQL, BDados.Conexao)
        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdPagamento <> Nothing Then
            With cmd
                .Parameters.Add("@CdPagamento", SqlDbType.Int)
                .Parameters("@CdPagamento").Value = CdPagamento
            End With
        End If
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Builds the insert command with its four parameters declared but empty. _incluir fills the
    ''' values, and the caller runs the command.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim cmd As SqlCommand
        Dim SQL As String
        SQL = PagamentoPorLanCcBancariaDALSQL._consultarSQLInsert()
        ' The connection is declared as DbConnection but is passed straight to the SqlCommand
        ' constructor. At runtime it must therefore be a SqlConnection, or the implicit conversion
        ' throws.
        cmd = New SqlCommand(SQL, conexao)
        With cmd
            ' For fixed-length types such as Int and Bit, SqlClient ignores Size. The last
            ' argument sets SourceColumn, which matters only when a data adapter maps row values.
            .Parameters.Add("@Cd_Pagamento",       System.Data.SqlDbType.Int, 10, "Cd_Pagamento")
            .Parameters.Add("@Cd_PessoaUsuaria",   System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ic_Sincronizado",    System.Data.SqlDbType.Bit, 6,  "Ic_Sincronizado")
            .Parameters.Add("@No_LanCcBancaria",   System.Data.SqlDbType.Int, 10, "No_LanCcBancaria")
        End With
        Return cmd
    End Function
    ''' <summary>
    ''' Update counterpart of _consultarComandoIncluir, declaring the same four parameters for the
    ''' _consultarSQLUpdate text.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim cmd As SqlCommand
        Dim SQL As String
        SQL = PagamentoPorLanCcBancariaDALSQL._consultarSQLUpdate()
        cmd = New SqlCommand(SQL, conexao)
        With cmd
            .Parameters.Add("@Cd_Pagamento",       System.Data.SqlDbType.Int, 10, "Cd_Pagamento")
            .Parameters.Add("@Cd_PessoaUsuaria",   System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ic_Sincronizado",    System.Data.SqlDbType.Bit, 6,  "Ic_Sincronizado")
            .Parameters.Add("@No_LanCcBancaria",   System.Data.SqlDbType.Int, 10, "No_LanCcBancaria")
        End With
        Return cmd
    End Function
    ''' <summary>
    ''' Declares only the three key parameters for the delete text. The key arguments passed in are
    ''' not read here; _excluir assigns the values afterwards.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoLanCcBancaria As Integer) As DbCommand
        Dim cmd As SqlCommand
        Dim SQL As String
        SQL = PagamentoPorLanCcBancariaDALSQL._consultarSQLDelete()
        cmd = New SqlCommand(SQL, conexao)
        With cmd
            .Parameters.Add("@Cd_Pagamento",       System.Data.SqlDbType.Int, 10, "Cd_Pagamento")
            .Parameters.Add("@Cd_PessoaUsuaria",   System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@No_LanCcBancaria",   System.Data.SqlDbType.Int, 10, "No_LanCcBancaria")
        End With
        Return cmd
    End Function

    ''' <summary>
    ''' Declares the three key parameters for the row-checksum update.
    ''' _atualizarCheckSumDeRegistroPAF assigns their values, using NULL for zero keys.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim cmd As SqlCommand
        Dim SQL As String
        SQL = PagamentoPorLanCcBancariaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        cmd = New SqlCommand(SQL, conexao)
        With cmd
            .Parameters.Add("@Cd_Pagamento", System.Data.SqlDbType.Int, 10, "Cd_Pagamento")
            .Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@No_LanCcBancaria", System.Data.SqlDbType.Int, 10, "No_LanCcBancaria")
        End With
        Return cmd
    End Function

    ''' <summary>
    ''' Table-checksum update command. No parameters are declared, so the SQL text must not refer to
    ''' any.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim cmd As SqlCommand
        Dim SQL As String
        SQL = PagamentoPorLanCcBancariaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        cmd = New SqlCommand(SQL, conexao)
        Return cmd
    End Function

End Class
