' Reads and writes LiberacaoBico rows in SQL Server through ADO.NET. Each method takes its SQL
' text from LiberacaoBicoDALSQL and binds its arguments as parameters on the connection held by
' BancoDeDados. It then executes the command: a reader for the lookups, a non-query for insert,
' update and delete, and a scalar for the existence test, identifier and checksum. On reads an
' integer argument of zero or a blank string means "not given"; on writes a zero key is stored as
' NULL. Every SqlException is rethrown as ExecuteSqlException, and no method here opens or closes
' the connection, so it must already be open.
Imports BriviLio.Valor.Comum
Imports System.Data.SqlClient
Imports System.Data.Common
''' <summary>
''' All members implement ILiberacaoBicoDAL privately, so callers can reach them only through a
''' reference typed as the interface.
''' </summary>
Public Class LiberacaoBicoDALSqlServer
    Implements ILiberacaoBicoDAL

#Region "Métodos de Consulta"

    Private Function ILiberacaoBicoDAL__consultar(ByRef BDados As BancoDeDados, Optional CdAbastecimento As Integer = 0, Optional CdBico As Byte = 0, Optional CdCliente As Integer = 0, Optional CdFuncionario As Integer = 0, Optional CdLiberacaoBico As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional CdVeiculo As String = "", Optional DsIdentificadorRFIDCliente As String = "", Optional DsIdentificadorRFIDFrentista As String = "", Optional NoSituacao As Integer = 0) As DbDataReader Implements ILiberacaoBicoDAL._consultar

        ' The SQL text is built from the same arguments, so each placeholder it contains must get
        ' a parameter of the same name below; SQL Server rejects a statement that references an
        ' undeclared parameter.
        Dim strSQL As String = LiberacaoBicoDALSQL._consultarSQLSelect(CdAbastecimento, CdBico, CdCliente, CdFuncionario, CdLiberacaoBico, CdPessoaUsuaria, CdVeiculo, DsIdentificadorRFIDCliente, DsIdentificadorRFIDFrentista, NoSituacao)
        ' DirectCast throws InvalidCastException if BancoDeDados holds a connection of another
        ' provider, so this class works only on a SqlConnection.
        Dim cmd = New SqlCommand(strSQL, DirectCast(BDados.Conexao, SqlConnection))

        If CdAbastecimento <> 0 Then
            With cmd
                .Parameters.Add("@CdAbastecimento", SqlDbType.Int)
                .Parameters("@CdAbastecimento").Value = CdAbastecimento
            End With
        End If
        ' CdBico is a Byte, so it is bound as Int by widening, and any value from 1 to 255 fits.
        If CdBico <> 0 Then
            With cmd
                .Parameters.Add("@CdBico", SqlDbType.Int)
                .Parameters("@CdBico").Value = CdBico
            End With
        End If
        If CdCliente <> 0 Then
            With cmd
                .Parameters.Add("@CdCliente", SqlDbType.Int)
                .Parameters("@CdCliente").Value = CdCliente
            End With
        End If
        If CdFuncionario <> 0 Then
            With cmd
                .Parameters.Add("@CdFuncionario", SqlDbType.Int)
                .Parameters("@CdFuncionario").Value = CdFuncionario
            End With
        End If
        If CdLiberacaoBico <> 0 Then
            With cmd
                .Parameters.Add("@CdLiberacaoBico", SqlDbType.Int)
                .Parameters("@CdLiberacaoBico").Value = CdLiberacaoBico
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' A string of spaces only trims to "" and binds nothing, but a non-blank value is sent
        ' untrimmed, so " ABC" is compared with its leading space.
        If CdVeiculo.Trim <> "" Then
            With cmd
                .Parameters.Add("@CdVeiculo", SqlDbType.VarChar)
                .Parameters("@CdVeiculo").Value = CdVeiculo
            End With
        End If
        If DsIdentificadorRFIDCliente.Trim <> "" Then
            With cmd
                .Parameters.Add("@DsIdentificadorRFIDCliente", SqlDbType.VarChar)
                .Parameters("@DsIdentificadorRFIDCliente").Value = DsIdentificadorRFIDCliente
            End With
        End If
        If DsIdentificadorRFIDFrentista.Trim <> "" Then
            With cmd
                .Parameters.Add("@DsIdentificadorRFIDFrentista", SqlDbType.VarChar)
                .Parameters("@DsIdentificadorRFIDFrentista").Value = DsIdentificadorRFIDFrentista
            End With
        End If
        If NoSituacao <> 0 Then
            With cmd
                .Parameters.Add("@NoSituacao", SqlDbType.Int)
                .Parameters("@NoSituacao").Value = NoSituacao
            End With
        End If

        Try
            ' The open reader is handed to the caller, who must close it; until then the
            ' connection can run no other command unless multiple active result sets are enabled.
            Return cmd.ExecuteReader()
        Catch exSQL As SqlException
            ' The original SqlException stays as the inner exception, and the message is built by
            ' MergeSqlEParametro from the failed command and the error.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, exSQL), exSQL)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Single-row lookup by the three key values; each is bound only when nonzero, under the same
    ''' placeholder names used by _consultar.
    ''' </summary>
    Private Function ILiberacaoBicoDAL__obter(ByRef BDados As BancoDeDados, ByRef CdBico As Byte, ByRef CdLiberacaoBico As Integer, ByRef CdPessoaUsuaria As Integer) As DbDataReader Implements ILiberacaoBicoDAL._obter

        Dim strSQL As String = LiberacaoBicoDALSQL._obterSQLSelect(CdBico, CdLiberacaoBico, CdPessoaUsuaria)
        Dim cmd = New SqlCommand(strSQL, DirectCast(BDados.Conexao, SqlConnection))

        If CdBico <> 0 Then
            With cmd
                .Parameters.Add("@CdBico", SqlDbType.Int)
                .Parameters("@CdBico").Value = CdBico
            End With
        End If
        If CdLiberacaoBico <> 0 Then
            With cmd
                .Parameters.Add("@CdLiberacaoBico", SqlDbType.Int)
                .Parameters("@CdLiberacaoBico").Value = CdLiberacaoBico
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' As in _consultar, the returned reader stays open and belongs to the caller.
        Try
            Return cmd.ExecuteReader()
        Catch exSQL As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, exSQL), exSQL)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Métodos de Manutenção"

    ''' <summary>
    ''' Insert: the command from _consultarComandoIncluir already declares every parameter, so this
    ''' method only assigns values, and every declared parameter receives one.
    ''' </summary>
    Private Sub ILiberacaoBicoDAL__incluir(ByRef BDados As BancoDeDados, ByRef LiberacaoBicoBO As LiberacaoBicoBO) Implements ILiberacaoBicoDAL._incluir
        Dim cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)


        With LiberacaoBicoBO
            ' A zero integer key is written as NULL rather than 0, so a BO whose CdAbastecimento
            ' is 0 yields a row with a NULL Cd_Abastecimento.
            If .CdAbastecimento <> 0 Then
                cmd.Parameters("@Cd_Abastecimento").Value = .CdAbastecimento
            Else
                cmd.Parameters("@Cd_Abastecimento").Value = Convert.DBNull
            End If
            If .CdBico <> 0 Then
                cmd.Parameters("@Cd_Bico").Value = .CdBico
            Else
                cmd.Parameters("@Cd_Bico").Value = Convert.DBNull
            End If
            If .CdCliente <> 0 Then
                cmd.Parameters("@Cd_Cliente").Value = .CdCliente
            Else
                cmd.Parameters("@Cd_Cliente").Value = Convert.DBNull
            End If
            If .CdFuncionario <> 0 Then
                cmd.Parameters("@Cd_Funcionario").Value = .CdFuncionario
            Else
                cmd.Parameters("@Cd_Funcionario").Value = Convert.DBNull
            End If
            If .CdLiberacaoBico <> 0 Then
                cmd.Parameters("@Cd_LiberacaoBico").Value = .CdLiberacaoBico
            Else
                cmd.Parameters("@Cd_LiberacaoBico").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' A string left as Nothing is written as an empty string, not NULL, so these three
            ' columns never receive NULL from this method.
            If .CdVeiculo IsNot Nothing Then
                cmd.Parameters("@Cd_Veiculo").Value = .CdVeiculo
            Else
                cmd.Parameters("@Cd_Veiculo").Value = String.Empty
            End If
            If .DsIdentificadorRFIDCliente IsNot Nothing Then
                cmd.Parameters("@Ds_IdentificadorRFIDCliente").Value = .DsIdentificadorRFIDCliente
            Else
                cmd.Parameters("@Ds_IdentificadorRFIDCliente").Value = String.Empty
            End If
            If .DsIdentificadorRFIDFrentista IsNot Nothing Then
                cmd.Parameters("@Ds_IdentificadorRFIDFrentista").Value = .DsIdentificadorRFIDFrentista
            Else
                cmd.Parameters("@Ds_IdentificadorRFIDFrentista").Value = String.Empty
            End If
            ' These numeric fields become NULL only when the property holds DBNull itself; any
            ' other value, zero included, is sent unchanged.
            If Not IsDBNull(.NoKm) Then
                cmd.Parameters("@No_Km").Value = .NoKm
            Else
                cmd.Parameters("@No_Km").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoSituacao) Then
                cmd.Parameters("@No_Situacao").Value = .NoSituacao
            Else
                cmd.Parameters("@No_Situacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtLitros) Then
                cmd.Parameters("@Qt_Litros").Value = .QtLitros
            Else
                cmd.Parameters("@Qt_Litros").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlLimite) Then
                cmd.Parameters("@Vl_Limite").Value = .VlLimite
            Else
                cmd.Parameters("@Vl_Limite").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlSaldo) Then
                cmd.Parameters("@Vl_Saldo").Value = .VlSaldo
            Else
                cmd.Parameters("@Vl_Saldo").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlTotal) Then
                cmd.Parameters("@Vl_Total").Value = .VlTotal
            Else
                cmd.Parameters("@Vl_Total").Value = Convert.DBNull
            End If
        End With

        Try
            ' The affected-row count is discarded, so the caller is not told how many rows the
            ' insert wrote.
            cmd.ExecuteNonQuery()
        Catch exSQL As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, exSQL), exSQL)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Update: the values are mapped exactly as in _incluir, and the key columns are bound like any
    ''' other field. The UPDATE text from LiberacaoBicoDALSQL decides which row the keys select, and
    ''' a key of zero is sent as NULL.
    ''' </summary>
    Private Sub ILiberacaoBicoDAL__alterar(ByRef BDados As BancoDeDados, ByRef LiberacaoBicoBO As LiberacaoBicoBO) Implements ILiberacaoBicoDAL._alterar
        Dim cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)


        With LiberacaoBicoBO
            If .CdAbastecimento <> 0 Then
                cmd.Parameters("@Cd_Abastecimento").Value = .CdAbastecimento
            Else
                cmd.Parameters("@Cd_Abastecimento").Value = Convert.DBNull
            End If
            If .CdBico <> 0 Then
                cmd.Parameters("@Cd_Bico").Value = .CdBico
            Else
                cmd.Parameters("@Cd_Bico").Value = Convert.DBNull
            End If
            If .CdCliente <> 0 Then
                cmd.Parameters("@Cd_Cliente").Value = .CdCliente
            Else
                cmd.Parameters("@Cd_Cliente").Value = Convert.DBNull
            End If
            If .CdFuncionario <> 0 Then
                cmd.Parameters("@Cd_Funcionario").Value = .CdFuncionario
            Else
                cmd.Parameters("@Cd_Funcionario").Value = Convert.DBNull
            End If
            If .CdLiberacaoBico <> 0 Then
                cmd.Parameters("@Cd_LiberacaoBico").Value = .CdLiberacaoBico
            Else
                cmd.Parameters("@Cd_LiberacaoBico").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdVeiculo IsNot Nothing Then
                cmd.Parameters("@Cd_Veiculo").Value = .CdVeiculo
            Else
                cmd.Parameters("@Cd_Veiculo").Value = String.Empty
            End If
            If .DsIdentificadorRFIDCliente IsNot Nothing Then
                cmd.Parameters("@Ds_IdentificadorRFIDCliente").Value = .DsIdentificadorRFIDCliente
            Else
                cmd.Parameters("@Ds_IdentificadorRFIDCliente").Value = String.Empty
            End If
            If .DsIdentificadorRFIDFrentista IsNot Nothing Then
                cmd.Parameters("@Ds_IdentificadorRFIDFrentista").Value = .DsIdentificadorRFIDFrentista
            Else
                cmd.Parameters("@Ds_IdentificadorRFIDFrentista").Value = String.Empty
            End If
            If Not IsDBNull(.NoKm) Then
                cmd.Parameters("@No_Km").Value = .NoKm
            Else
                cmd.Parameters("@No_Km").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoSituacao) Then
                cmd.Parameters("@No_Situacao").Value = .NoSituacao
            Else
                cmd.Parameters("@No_Situacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtLitros) Then
                cmd.Parameters("@Qt_Litros").Value = .QtLitros
            Else
                cmd.Parameters("@Qt_Litros").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlLimite) Then
                cmd.Parameters("@Vl_Limite").Value = .VlLimite
            Else
                cmd.Parameters("@Vl_Limite").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlSaldo) Then
                cmd.Parameters("@Vl_Saldo").Value = .VlSaldo
            Else
                cmd.Parameters("@Vl_Saldo").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlTotal) Then
                cmd.Parameters("@Vl_Total").Value = .VlTotal
            Else
                cmd.Parameters("@Vl_Total").Value = Convert.DBNull
            End If
        End With

        Try
            ' The row count is discarded, so an update that matches no row finishes without an
            ' error.
            cmd.ExecuteNonQuery()
        Catch exSQL As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, exSQL), exSQL)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Delete by the three key values. Unlike the lookups, all three are always bound, even when
    ''' zero, so a zero key is compared as the value 0 and not skipped.
    ''' </summary>
    Private Sub ILiberacaoBicoDAL__excluir(ByRef BDados As BancoDeDados, ByRef CdBico As Byte, ByRef CdLiberacaoBico As Integer, ByRef CdPessoaUsuaria As Integer) Implements ILiberacaoBicoDAL._excluir
        Dim cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdBico, CdLiberacaoBico, CdPessoaUsuaria)

        ' The three parameters are declared in _consultarComandoExcluir; here they only receive
        ' their values.
        cmd.Parameters("@Cd_Bico").Value = CdBico
        cmd.Parameters("@Cd_LiberacaoBico").Value = CdLiberacaoBico
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        Try
            ' A delete that matches no row raises no error, because the row count is ignored.
            cmd.ExecuteNonQuery()
        Catch exSQL As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, exSQL), exSQL)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region "Métodos de Validação"

    ''' <summary>
    ''' Existence test: it runs the scalar query for the given keys and reports whether it returned
    ''' any non-empty text. Zero keys are left unbound, as in _obter.
    ''' </summary>
    Private Function ILiberacaoBicoDAL__existe(ByRef BDados As BancoDeDados, ByRef CdBico As Byte, ByRef CdLiberacaoBico As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements ILiberacaoBicoDAL._existe
        Dim strSQL As String = LiberacaoBicoDALSQL._existeSQLSelect(CdBico, CdLiberacaoBico, CdPessoaUsuaria)
        Dim cmd = New SqlCommand(strSQL, DirectCast(BDados.Conexao, SqlConnection))
        If CdBico <> 0 Then
            With cmd
                .Parameters.Add("@CdBico", SqlDbType.Int)
                .Parameters("@CdBico").Value = CdBico
            End With
        End If
        If CdLiberacaoBico <> 0 Then
            With cmd
                .Parameters.Add("@CdLiberacaoBico", SqlDbType.Int)
                .Parameters("@CdLiberacaoBico").Value = CdLiberacaoBico
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Dim strAux As String
        Try
            ' With no rows, ExecuteScalar returns Nothing, and CStr keeps it as Nothing.
            strAux = CStr(cmd.ExecuteScalar())

            ' In Visual Basic a string compared with "" treats Nothing as empty, so a query with
            ' no rows yields False here, and so does a first column holding "".
            If strAux <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch exSQL As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, exSQL), exSQL)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Métodos de Consulta de Identificador"

    ''' <summary>
    ''' Asks the database for the next identifier; the command carries no parameters.
    ''' </summary>
    Private Function ILiberacaoBicoDAL__consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ILiberacaoBicoDAL._consultarIdentificador
        Dim strSQL As String = LiberacaoBicoDALSQL._consultarSQLSelectIdentificador()
        Dim cmd = New SqlCommand(strSQL, DirectCast(BDados.Conexao, SqlConnection))

        Try
            ' The batch reads and raises the counter in one transaction, under an update lock,
            ' so two callers never get the same number. A DBNull result cannot be converted to
            ' Integer.
            Return CType(cmd.ExecuteScalar(), Integer)
        Catch exSQL As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, exSQL), exSQL)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Métodos CheckSum"

    ''' <summary>
    ''' Calcula o checksum de dados
    ''' </summary>
    ''' <param name="BDados"></param>
    ''' <returns>valor checksum</returns>
    ''' <remarks></remarks>
    Private Function ILiberacaoBicoDAL__obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdBico As Byte, ByRef CdLiberacaoBico As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements ILiberacaoBicoDAL._obterNoCheckSum
        ' Checksum lookup for the given keys, with zero keys left unbound, as in _obter.
        Dim strSQL As String = LiberacaoBicoDALSQL._obterNoCheckSumSQLSelect(CdBico, CdLiberacaoBico, CdPessoaUsuaria)
        Dim cmd = New SqlCommand(strSQL, DirectCast(BDados.Conexao, SqlConnection))

        If CdBico <> 0 Then
            With cmd
                .Parameters.Add("@CdBico", SqlDbType.Int)
                .Parameters("@CdBico").Value = CdBico
            End With
        End If
        If CdLiberacaoBico <> 0 Then
            With cmd
                .Parameters.Add("@CdLiberacaoBico", SqlDbType.Int)
                .Parameters("@CdLiberacaoBico").Value = CdLiberacaoBico
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If


        Try
            ' A DBNull result is returned as 0. Otherwise the scalar query is executed again and
            ' its value converted with CInt, so the two executions must agree on the same row.
            If IsDBNull(cmd.ExecuteScalar()) Then
                Return 0
            Else
                Return CInt(cmd.ExecuteScalar())
            End If

        Catch exSQL As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, exSQL), exSQL)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Métodos de Criação de Comandos"

    ''' <summary>
    ''' Builds the INSERT command with all fifteen parameters declared and no values set; _incluir
    ''' fills them in. The names here must match the placeholders in _consultarSQLInsert and the
    ''' keys used by _incluir.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim strSQL As String = LiberacaoBicoDALSQL._consultarSQLInsert()
        Dim cmd = New SqlCommand(strSQL, DirectCast(conexao, SqlConnection))
        With cmd
            ' The fourth argument is the source column, which is used only when a DataAdapter
            ' fills parameters from a DataRow; _incluir assigns every value directly.
            .Parameters.Add("@Cd_Abastecimento", SqlDbType.Int, 10, "Cd_Abastecimento")
            .Parameters.Add("@Cd_Bico", SqlDbType.Int, 10, "Cd_Bico")
            .Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
            .Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
            .Parameters.Add("@Cd_LiberacaoBico", SqlDbType.Int, 10, "Cd_LiberacaoBico")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            ' With an explicit Size, SqlParameter cuts a longer string to that length before
            ' sending: 8 characters for the vehicle code and 16 for each RFID identifier.
            .Parameters.Add("@Cd_Veiculo", SqlDbType.VarChar, 8, "Cd_Veiculo")
            .Parameters.Add("@Ds_IdentificadorRFIDCliente", SqlDbType.VarChar, 16, "Ds_IdentificadorRFIDCliente")
            .Parameters.Add("@Ds_IdentificadorRFIDFrentista", SqlDbType.VarChar, 16, "Ds_IdentificadorRFIDFrentista")
            .Parameters.Add("@No_Km", SqlDbType.Int, 10, "No_Km")
            .Parameters.Add("@No_Situacao", SqlDbType.Int, 10, "No_Situacao")
            ' For a decimal the size argument does not set precision or scale, so the value is
            ' sent as the Decimal it holds.
            .Parameters.Add("@Qt_Litros", SqlDbType.Decimal, 15, "Qt_Litros")
            .Parameters.Add("@Vl_Limite", SqlDbType.Decimal, 15, "Vl_Limite")
            .Parameters.Add("@Vl_Saldo", SqlDbType.Decimal, 15, "Vl_Saldo")
            .Parameters.Add("@Vl_Total", SqlDbType.Decimal, 15, "Vl_Total")

        End With
        Return cmd
    End Function
    ''' <summary>
    ''' Builds the UPDATE command with the same fifteen parameters as the insert; the names must
    ''' match the placeholders in _consultarSQLUpdate.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim strSQL As String = LiberacaoBicoDALSQL._consultarSQLUpdate()
        Dim cmd = New SqlCommand(strSQL, DirectCast(conexao, SqlConnection))
        With cmd
            .Parameters.Add("@Cd_Abastecimento", SqlDbType.Int, 10, "Cd_Abastecimento")
            .Parameters.Add("@Cd_Bico", SqlDbType.Int, 10, "Cd_Bico")
            .Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
            .Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
            .Parameters.Add("@Cd_LiberacaoBico", SqlDbType.Int, 10, "Cd_LiberacaoBico")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_Veiculo", SqlDbType.VarChar, 8, "Cd_Veiculo")
            .Parameters.Add("@Ds_IdentificadorRFIDCliente", SqlDbType.VarChar, 16, "Ds_IdentificadorRFIDCliente")
            .Parameters.Add("@Ds_IdentificadorRFIDFrentista", SqlDbType.VarChar, 16, "Ds_IdentificadorRFIDFrentista")
            .Parameters.Add("@No_Km", SqlDbType.Int, 10, "No_Km")
            .Parameters.Add("@No_Situacao", SqlDbType.Int, 10, "No_Situacao")
            .Parameters.Add("@Qt_Litros", SqlDbType.Decimal, 15, "Qt_Litros")
            .Parameters.Add("@Vl_Limite", SqlDbType.Decimal, 15, "Vl_Limite")
            .Parameters.Add("@Vl_Saldo", SqlDbType.Decimal, 15, "Vl_Saldo")
            .Parameters.Add("@Vl_Total", SqlDbType.Decimal, 15, "Vl_Total")

        End With
        Return cmd
    End Function
    ''' <summary>
    ''' Builds the DELETE command with only the three key parameters. The values passed in are not
    ''' assigned here; _excluir sets them after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdBico As Byte, ByRef CdLiberacaoBico As Integer, ByRef CdPessoaUsuaria As Integer) As DbCommand
        Dim strSQL As String = LiberacaoBicoDALSQL._consultarSQLDelete()
        Dim cmd = New SqlCommand(strSQL, DirectCast(conexao, SqlConnection))
        With cmd
            ' These names use underscores (@Cd_Bico), unlike the lookup placeholders (@CdBico), so
            ' each must match the text from _consultarSQLDelete.
            .Parameters.Add("@Cd_Bico", SqlDbType.Int, 10, "Cd_Bico")
            .Parameters.Add("@Cd_LiberacaoBico", SqlDbType.Int, 10, "Cd_LiberacaoBico")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        End With
        Return cmd
    End Function

#End Region

End Class
