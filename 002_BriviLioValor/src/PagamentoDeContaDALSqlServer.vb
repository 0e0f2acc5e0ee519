Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Fabrica
Imports BriviLio.Valor.Comum.Utils
''' <summary>
''' Holds no fields, so each call builds a fresh SqlCommand, and any connection state lives in the
''' BancoDeDados passed in. Its Conexao must be a SqlConnection, or the CType cast throws
''' InvalidCastException.
''' </summary>
Public Class PagamentoDeContaDALSqlServer
    Implements IPagamentoDeContaDAL

#Region "Select"

    Private Function _consultar(ByRef BDados As BancoDeDados, _
            Optional ByVal CdFuncionario As Int32 = 0, _
            Optional ByVal CdPagamento As Int32 = 0, _
            Optional ByVal CdPessoaUsuaria As Int32 = 0, _
            Optional ByVal NoContasAPagar As Int32 = 0) As DbDataReader _
        Implements IPagamentoDeContaDAL._consultar
        ' The builder receives the same four values, so the placeholders in its text must line up
        ' with the parameters added below. SQL Server rejects a command whose text names a
        ' parameter that was never added.
        Dim sql As String = PagamentoDeContaDALSQL._consultarSQLSelect(CdFuncionario, CdPagamento, CdPessoaUsuaria, NoContasAPagar)
        Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))
        If CdFuncionario <> 0 Then
            With cmd
                .Parameters.Add("@CdFuncionario", SqlDbType.Int)
                .Parameters("@CdFuncionario").Value = CdFuncionario
            End With
        End If
        If CdPagamento <> 0 Then
            With cmd
                .Parameters.Add("@CdPagamento", SqlDbType.Int)
                .Parameters("@CdPagamento").Value = CdPagamento
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoContasAPagar <> 0 Then
            With cmd
                .Parameters.Add("@NoContasAPagar", SqlDbType.Int)
                .Parameters("@NoContasAPagar").Value = NoContasAPagar
            End With
        End If

        ' The reader stays open on the connection, and the caller has to close it before running
        ' another command there, unless the connection allows multiple active result sets.
        Try
            Return cmd.ExecuteReader
        Catch ti As SqlException
            ' MergeSqlEParametro combines the command and the SQL error into the message text, and
            ' the original SqlException is kept as the inner exception.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ti), ti)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Uses the same filtering scheme as _consultar but with only the three-part identity. The
    ''' ByRef arguments are only read here and never assigned, so the caller's variables come back
    ''' unchanged.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, _
            ByRef CdPagamento As Int32, _
            ByRef CdPessoaUsuaria As Int32, _
            ByRef NoContasAPagar As Int32) As DbDataReader _
        Implements IPagamentoDeContaDAL._obter
        ' The builder again gets exactly the keys whose nonzero values decide which parameters are
        ' added below.
        Dim sql As String = PagamentoDeContaDALSQL._obterSQLSelect(CdPagamento, CdPessoaUsuaria, NoContasAPagar)
        Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))
        If CdPagamento <> 0 Then
            With cmd
                .Parameters.Add("@CdPagamento", SqlDbType.Int)
                .Parameters("@CdPagamento").Value = CdPagamento
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoContasAPagar <> 0 Then
            With cmd
                .Parameters.Add("@NoContasAPagar", SqlDbType.Int)
                .Parameters("@NoContasAPagar").Value = NoContasAPagar
            End With
        End If

        Try
            Return cmd.ExecuteReader
        Catch ti As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ti), ti)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


#Region "Incluir"
    ''' <summary>
    ''' Inserts one row from the business object using the command prepared by
    ''' _consultarComandoIncluir. The parameter names used here must match the ones declared there
    ''' exactly, or the Parameters indexer lookup fails.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, _
                 ByRef PagamentoDeContaBO As PagamentoDeContaBO) _
        Implements IPagamentoDeContaDAL._incluir
        Dim cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With PagamentoDeContaBO

            ' A zero key is written as DBNull rather than 0, so CdFuncionario = 0 sends NULL for
            ' that column.
            If .CdFuncionario <> 0 Then
                cmd.Parameters("@Cd_Funcionario").Value = .CdFuncionario
            Else
                cmd.Parameters("@Cd_Funcionario").Value = System.Convert.DBNull
            End If
            If .CdPagamento <> 0 Then
                cmd.Parameters("@Cd_Pagamento").Value = .CdPagamento
            Else
                cmd.Parameters("@Cd_Pagamento").Value = System.Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            ' Ic_Sincronizado is tested with IsDBNull instead of a zero check, so a False flag is
            ' still sent as a bit value rather than NULL.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If
            If .NoContasAPagar <> 0 Then
                cmd.Parameters("@No_ContasAPagar").Value = .NoContasAPagar
            Else
                cmd.Parameters("@No_ContasAPagar").Value = System.Convert.DBNull
            End If
        End With

        Try
            ' The affected-row count from ExecuteNonQuery is discarded, so a statement that
            ' touches no rows raises nothing here.
            cmd.ExecuteNonQuery()
        Catch ti As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ti), ti)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region "Alterar"
    ''' <summary>
    ''' Updates one row with the same field-to-parameter mapping as _incluir, including
    ''' zero-to-DBNull. Which columns the key parameters match on is decided by the text from
    ''' _consultarSQLUpdate.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, _
                 ByRef PagamentoDeContaBO As PagamentoDeContaBO) _
        Implements IPagamentoDeContaDAL._alterar
        Dim cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With PagamentoDeContaBO
            If .CdFuncionario <> 0 Then
                cmd.Parameters("@Cd_Funcionario").Value = .CdFuncionario
            Else
                cmd.Parameters("@Cd_Funcionario").Value = System.Convert.DBNull
            End If
            If .CdPagamento <> 0 Then
                cmd.Parameters("@Cd_Pagamento").Value = .CdPagamento
            Else
                cmd.Parameters("@Cd_Pagamento").Value = System.Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If
            If .NoContasAPagar <> 0 Then
                cmd.Parameters("@No_ContasAPagar").Value = .NoContasAPagar
            Else
                cmd.Parameters("@No_ContasAPagar").Value = System.Convert.DBNull
            End If
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ti As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ti), ti)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "Excluir"
    ''' <summary>
    ''' Deletes by the three-part key. Unlike insert and update, the values are copied as given, so
    ''' a zero key is sent as 0, not DBNull.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, _
                 ByRef CdPagamento As Int32, _
                 ByRef CdPessoaUsuaria As Int32, _
                 ByRef NoContasAPagar As Int32) _
        Implements IPagamentoDeContaDAL._excluir
        Dim cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPagamento, CdPessoaUsuaria, NoContasAPagar)
        cmd.Parameters("@Cd_Pagamento").Value = CdPagamento
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        cmd.Parameters("@No_ContasAPagar").Value = NoContasAPagar

        Try
            cmd.ExecuteNonQuery()
        Catch ti As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ti), ti)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#End Region

    ''' <summary>
    ''' Reports whether a row matches the nonzero keys supplied, using the same optional-parameter
    ''' scheme as _obter.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, _
                 ByRef CdPagamento As Int32, _
                 ByRef CdPessoaUsuaria As Int32, _
                 ByRef NoContasAPagar As Int32) As Boolean _
        Implements IPagamentoDeContaDAL._existe
        Dim sql As String = PagamentoDeContaDALSQL._existeSQLSelect(CdPagamento, CdPessoaUsuaria, NoContasAPagar)
        Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))
        If CdPagamento <> 0 Then
            With cmd
                .Parameters.Add("@CdPagamento", SqlDbType.Int)
                .Parameters("@CdPagamento").Value = CdPagamento
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoContasAPagar <> 0 Then
            With cmd
                .Parameters.Add("@NoContasAPagar", SqlDbType.Int)
                .Parameters("@NoContasAPagar").Value = NoContasAPagar
            End With
        End If

        Try
            ' With no row, ExecuteScalar returns Nothing and CStr keeps it Nothing. VB string
            ' comparison treats Nothing as equal to String.Empty, so the method returns False. A
            ' non-empty first column returns True.
            Dim resultado As String = CStr(cmd.ExecuteScalar())
            If resultado <> String.Empty Then Return True
            Return False
        Catch ti As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ti), ti)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the identifier query with no parameters and converts its single value to Int32 with VB
    ''' conversion rules.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 _
        Implements IPagamentoDeContaDAL._consultarIdentificador

        Dim sql As String = PagamentoDeContaDALSQL._consultarSQLSelectIdentificador()
        Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

        Try
            Return CType(cmd.ExecuteScalar(), Int32)
        Catch ti As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ti), ti)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads the stored checksum for the three-part key, where zero keys are again left out of the
    ''' parameter list.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                                      ByRef CdPagamento As Int32, _
                                      ByRef CdPessoaUsuaria As Int32, _
                                      ByRef NoContasAPagar As Int32) As Int32 _
                    Implements IPagamentoDeContaDAL._obterNoCheckSum

        Dim sql As String = PagamentoDeContaDALSQL._obterNoCheckSumSQLSelect(CdPagamento, CdPessoaUsuaria, NoContasAPagar)
        Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

        If CdPagamento <> 0 Then
            With cmd
                .Parameters.Add("@CdPagamento", SqlDbType.Int)
                .Parameters("@CdPagamento").Value = CdPagamento
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoContasAPagar <> 0 Then
            With cmd
                .Parameters.Add("@NoContasAPagar", SqlDbType.Int)
                .Parameters("@NoContasAPagar").Value = NoContasAPagar
            End With
        End If

        Try
            ' ExecuteScalar runs once here only to test for DBNull, which maps to 0. Otherwise the
            ' query runs again and that second result is converted to Int32.
            If IsDBNull(cmd.ExecuteScalar) Then
                Return 0
            End If
            Return CType(cmd.ExecuteScalar(), Int32)
        Catch ti As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ti), ti)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the per-record checksum update for the key held in the object. Only the three key
    ''' fields are bound, so any checksum computation is carried out by the SQL text itself.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
                        ByRef PagamentoDeContaBO As PagamentoDeContaBO) _
            Implements IPagamentoDeContaDAL._atualizarCheckSumDeRegistroPAF
        ' The command comes with its three key parameters already declared, so the assignments
        ' below only set values.
        Dim cmd As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With PagamentoDeContaBO

            If .CdPagamento <> 0 Then
                cmd.Parameters("@Cd_Pagamento").Value = .CdPagamento
            Else
                cmd.Parameters("@Cd_Pagamento").Value = System.Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            If .NoContasAPagar <> 0 Then
                cmd.Parameters("@No_ContasAPagar").Value = .NoContasAPagar
            Else
                cmd.Parameters("@No_ContasAPagar").Value = System.Convert.DBNull
            End If
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ti As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ti), ti)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-wide checksum update, which takes no parameters and is scoped entirely by its
    ''' SQL text.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) _
            Implements IPagamentoDeContaDAL._atualizarCheckSumDeTabelaPAF

        Dim cmd As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ti As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ti), ti)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Checks the table-wide checksum and returns True only when the validation query yields zero.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean _
                Implements IPagamentoDeContaDAL._validarCheckSumDeTabelaPAF

        Dim sql As String = PagamentoDeContaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))
        Dim flagNoCheckSum As Boolean = False
        Try
            ' The scalar is compared with 0 through late binding, so True results only when the
            ' query yields a value equal to zero, and any other value leaves the flag False.
            If cmd.ExecuteScalar = 0 Then flagNoCheckSum = True
            Return flagNoCheckSum
        Catch ti As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ti), ti)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Checks the checksum of one record identified by the key fields of the object, following the
    ''' same zero-means-True rule as the table check.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PagamentoDeContaBO As PagamentoDeContaBO) As Boolean _
        Implements IPagamentoDeContaDAL._validarCheckSumDeRegistroPAF

        Dim sql As String = PagamentoDeContaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

        ' Parameters are declared inline here instead of through a factory function. The source
        ' column names matter only to a DataAdapter and play no part when values are set directly.
        cmd.Parameters.Add("@Cd_Pagamento", SqlDbType.Int, 10, "Cd_Pagamento")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@No_ContasAPagar", SqlDbType.Int, 10, "No_ContasAPagar")

        With PagamentoDeContaBO

            If .CdPagamento <> 0 Then
                cmd.Parameters("@Cd_Pagamento").Value = .CdPagamento
            Else
                cmd.Parameters("@Cd_Pagamento").Value = System.Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            If .NoContasAPagar <> 0 Then
                cmd.Parameters("@No_ContasAPagar").Value = .NoContasAPagar
            Else
                cmd.Parameters("@No_ContasAPagar").Value = System.Convert.DBNull
            End If
        End With

        ' flagNoCheckSum starts as False by default, so the result stays False unless the scalar
        ' equals 0.
        Dim flagNoCheckSum As Boolean
        Try
            If cmd.ExecuteScalar = 0 Then flagNoCheckSum = True
            Return flagNoCheckSum
        Catch ti As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ti), ti)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Counts payments tied to the same bank entry as the given payment of the given user.
    ''' </summary>
    Private Function _obterQuantidadePagamentoMesmoLancamentoBancario(ByRef BDados As BancoDeDados, _
                                                            ByVal CdPessoaUsuaria As Int32, _
                                                            ByVal CdPagamento As Int32) As Int32 _
        Implements IPagamentoDeContaDAL._obterQuantidadePagamentoMesmoLancamentoBancario
        ' The SQL text is built without arguments, so its placeholders do not vary with which keys
        ' are nonzero.
        Dim SQL As String = PagamentoDeContaDALSQL._obterQuantidadePagamentoMesmoLancamentoBancarioSQL()
        Dim cmd As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdPagamento <> 0 Then
            With cmd
                .Parameters.Add("@CdPagamento", SqlDbType.Int)
                .Parameters("@CdPagamento").Value = CdPagamento
            End With
        End If
        Try
            ' The count comes back as the single scalar value converted to Int32.
            Return CType(cmd.ExecuteScalar(), Int32)
        Catch ti As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ti), ti)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Lists payments of one account, keyed by user and account number, with both keys following
    ''' the zero-means-omitted rule. As with _consultar, the returned open reader must be closed by
    ''' the caller.
    ''' </summary>
    Private Function _consultarPagamentPorConta(ByRef BDados As BancoDeDados, _
            ByVal CdPessoaUsuaria As Int32, _
            ByVal NoContasAPagar As Int32) As DbDataReader _
        Implements IPagamentoDeContaDAL._consultarPagamentPorConta
        Dim SQL As String = PagamentoDeContaDALSQL._consultarPagamentPorContaSQL()
        Dim cmd As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoContasAPagar <> 0 Then
            With cmd
                .Parameters.Add("@NoContasAPagar", SqlDbType.Int)
                .Parameters("@NoContasAPagar").Value = NoContasAPagar
            End With
        End If

        Try
            Return cmd.ExecuteReader
        Catch ti As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ti), ti)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds the insert command with all five parameters declared up front, so _incluir can assign
    ''' them by name. For Int and Bit the declared sizes 10 and 6 are ignored, because those types
    ''' have a fixed length.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = PagamentoDeContaDALSQL._consultarSQLInsert()
        Dim cmd As New SqlCommand(sql, CType(conexao, SqlConnection))

        cmd.Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
        cmd.Parameters.Add("@Cd_Pagamento", SqlDbType.Int, 10, "Cd_Pagamento")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@No_ContasAPagar", SqlDbType.Int, 10, "No_ContasAPagar")

        Return cmd
    End Function
    ''' <summary>
    ''' Mirrors _consultarComandoIncluir for the update text and keeps the same five parameter names
    ''' that _alterar fills.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = PagamentoDeContaDALSQL._consultarSQLUpdate()
        Dim cmd As New SqlCommand(sql, CType(conexao, SqlConnection))

        cmd.Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
        cmd.Parameters.Add("@Cd_Pagamento", SqlDbType.Int, 10, "Cd_Pagamento")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@No_ContasAPagar", SqlDbType.Int, 10, "No_ContasAPagar")

        Return cmd
    End Function
    ''' <summary>
    ''' Declares the three key parameters for the delete text, and _excluir assigns their values
    ''' after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, _
                        ByRef CdPagamento As Int32, _
                                            ByRef CdPessoaUsuaria As Int32, _
                                            ByRef NoContasAPagar As Int32) As DbCommand
        Dim sql As String = PagamentoDeContaDALSQL._consultarSQLDelete()
        Dim cmd As New SqlCommand(sql, CType(conexao, SqlConnection))

        cmd.Parameters.Add("@Cd_Pagamento", SqlDbType.Int, 10, "Cd_Pagamento")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@No_ContasAPagar", SqlDbType.Int, 10, "No_ContasAPagar")

        Return cmd
    End Function

    ''' <summary>
    ''' Declares only the three key parameters for the per-record checksum update, matching the
    ''' names _atualizarCheckSumDeRegistroPAF fills.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = PagamentoDeContaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim cmd As New SqlCommand(sql, CType(conexao, SqlConnection))

        cmd.Parameters.Add("@Cd_Pagamento", SqlDbType.Int, 10, "Cd_Pagamento")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@No_ContasAPagar", SqlDbType.Int, 10, "No_ContasAPagar")

        Return cmd
    End Function


    ''' <summary>
    ''' Wraps the table-wide checksum update text in a command with no parameters, ready for
    ''' _atualizarCheckSumDeTabelaPAF to execute.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = PagamentoDeContaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim cmd As New SqlCommand(sql, CType(conexao, SqlConnection))
        Return cmd
    End Function
End Class
