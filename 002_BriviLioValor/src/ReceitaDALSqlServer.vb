' Reads and writes receita rows in SQL Server, plus the checksum, counterpart and key lookups
' linked to them, over the connection held in a BancoDeDados. Each public member takes its SQL
' text from ReceitaDALSQL, builds a SqlCommand on BDados.Conexao, binds parameters, runs it and
' returns a reader, scalar or nothing. Query methods add a parameter only when its filter value is
' nonzero or non-empty. Write methods instead get a command whose parameters are already declared
' by one of the private builders at the end, and send NULL for missing values. Every SqlException
' is rethrown as ExecuteSqlException, with text from MergeSqlEParametro that combines the command
' and the error.
Imports System.Data.SqlClient
Imports System.Transactions
Imports BriviLio.Valor.Comum.Conversor.ParaString
Imports BriviLio.Valor.Controlador
Imports System.Data.Common

''' <summary>
''' The class holds no fields, so every call depends only on its arguments and the caller's
''' connection. Readers returned here stay open on that connection until the caller closes them.
''' </summary>
Public Class ReceitaDALSqlServer
    Implements IReceitaDAL

    ''' <summary>
    ''' Zero, Nothing and empty-string arguments mean "no filter" for this search. The returned
    ''' DbDataReader belongs to the caller, who must close it before running other commands on the
    ''' same connection.
    ''' </summary>
    Function Consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal DtLancamentoInicial As Date = Nothing, Optional ByVal DtLancamentoFinal As Date = Nothing, Optional ByVal NoNota As Int32 = 0, Optional ByVal NoReceita As Int32 = 0, Optional ByVal NmCliente As String = "") As DbDataReader Implements IReceitaDAL._consultar
        Dim CmdString As String
        ' The SQL builder gets the same filter values that decide below which parameters are
        ' added. The tests here must stay in step with the placeholders it writes, or the server
        ' reports an undeclared variable.
        CmdString = ReceitaDALSQL._consultarSQLSelect(CdPessoaUsuaria, DtLancamentoInicial, DtLancamentoFinal, NoNota, NoReceita, NmCliente)
        Dim Cmd As New SqlCommand(CmdString, BDados.Conexao)
        ' An Int32 used as a condition is True when nonzero. With CdPessoaUsuaria = 0 no parameter
        ' is added, and with 7 "@CdPessoaUsuaria" is bound to 7.
        If CdPessoaUsuaria Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' A Date equal to Nothing is DateTime.MinValue, so the range is bound only when both ends
        ' were passed. Giving just one date adds neither parameter.
        If DtLancamentoInicial <> Nothing And DtLancamentoFinal <> Nothing Then
            With Cmd
                .Parameters.Add("@DtLancamentoInicial", SqlDbType.DateTime)
                .Parameters.Add("@DtLancamentoFinal", SqlDbType.DateTime)
                .Parameters("@DtLancamentoInicial").Value = DtLancamentoInicial
                .Parameters("@DtLancamentoFinal").Value = DtLancamentoFinal
            End With
        End If
        If NoNota Then
            With Cmd
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If
        If NoReceita Then
            With Cmd
                .Parameters.Add("@NoReceita", SqlDbType.Int)
                .Parameters("@NoReceita").Value = NoReceita
            End With
        End If
        ' Only a non-empty name is bound. The value is passed as-is, so any wildcards or case
        ' rules come from the SQL text.
        If NmCliente <> String.Empty Then
            With Cmd
                .Parameters.Add("@NmCliente", SqlDbType.VarChar)
                .Parameters("@NmCliente").Value = NmCliente
            End With
        End If
        ' Only SqlException is wrapped, so the message carries the command and its parameters. Any
        ' other exception is rethrown unchanged in type.
        Try
            Return Cmd.ExecuteReader
        Catch ex As SqlException
            ' MergeSqlEParametro gets the command after all parameters are set, so the wrapped
            ' error can show the values that were sent.
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads one receita by owner and number. A zero key leaves its parameter unbound, the same way
    ''' Consultar treats filters. The caller must close the returned reader.
    ''' </summary>
    Function Obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As System.Int32, ByRef NoReceita As System.Int32) As DbDataReader Implements IReceitaDAL._obter
        Dim CmdString As String
        CmdString = ReceitaDALSQL._obterSQLSelect(CdPessoaUsuaria, NoReceita)
        Dim Cmd As New SqlCommand(CmdString, BDados.Conexao)
        ' Treats zero as absent, matching the check in _obterSQLSelect's arguments. The builder
        ' receives the same two values.
        If CdPessoaUsuaria Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoReceita Then
            With Cmd
                .Parameters.Add("@NoReceita", SqlDbType.Int)
                .Parameters("@NoReceita").Value = NoReceita
            End With
        End If

        Try
            Return Cmd.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one row from ReceitaBO. The command and its thirteen typed parameters come from
    ''' _consultarComandoIncluir, so this method only assigns values. A parameter left without a
    ''' value would make the insert fail.
    ''' </summary>
    Sub Incluir(ByRef BDados As BancoDeDados, ByRef ReceitaBO As ReceitaBO) Implements IReceitaDAL._incluir
        Dim Cmd As DbCommand
        ' BDados.Conexao is passed on to SqlCommand's constructor, which requires a SqlConnection.
        Cmd = _consultarComandoIncluir(BDados.Conexao)
        With ReceitaBO
            ' For CdCliente, CdPessoaUsuaria and NoReceita, zero is stored as NULL. A CdCliente of
            ' 0 becomes NULL, and 15 is stored as 15.
            If .CdCliente Then
                Cmd.Parameters("@Cd_Cliente").Value = .CdCliente
            Else
                Cmd.Parameters("@Cd_Cliente").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria Then
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' IsDBNull is True only when the value is DBNull itself. Fields tested this way are
            ' sent unchanged otherwise, so a 0 in CdReceita is stored as 0 and not as NULL.
            If Not IsDBNull(.CdReceita) Then
                Cmd.Parameters("@Cd_Receita").Value = .CdReceita
            Else
                Cmd.Parameters("@Cd_Receita").Value = Convert.DBNull
            End If
            If Not IsDBNull(.CdSeqReceita) Then
                Cmd.Parameters("@Cd_SeqReceita").Value = .CdSeqReceita
            Else
                Cmd.Parameters("@Cd_SeqReceita").Value = Convert.DBNull
            End If
            ' A Nothing description becomes NULL, while an empty string is stored as an empty
            ' string.
            If .DsReceita IsNot Nothing Then
                Cmd.Parameters("@Ds_Receita").Value = .DsReceita
            Else
                Cmd.Parameters("@Ds_Receita").Value = Convert.DBNull
            End If
            ' Nothing for a Date is DateTime.MinValue, which maps to NULL here. This keeps it out
            ' of a DateTime column, whose range starts in 1753.
            If .DtInclusao <> Nothing Then
                Cmd.Parameters("@Dt_Inclusao").Value = .DtInclusao
            Else
                Cmd.Parameters("@Dt_Inclusao").Value = Convert.DBNull
            End If
            If .DtLancamento <> Nothing Then
                Cmd.Parameters("@Dt_Lancamento").Value = .DtLancamento
            Else
                Cmd.Parameters("@Dt_Lancamento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcLancamentoFeitoPeloSistema) Then
                Cmd.Parameters("@Ic_LancamentoFeitoPeloSistema").Value = .IcLancamentoFeitoPeloSistema
            Else
                Cmd.Parameters("@Ic_LancamentoFeitoPeloSistema").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoNota) Then
                Cmd.Parameters("@No_Nota").Value = .NoNota
            Else
                Cmd.Parameters("@No_Nota").Value = Convert.DBNull
            End If
            ' NoReceita follows the zero-means-NULL rule, unlike NoNota just above, which only
            ' becomes NULL when it holds DBNull.
            If .NoReceita Then
                Cmd.Parameters("@No_Receita").Value = .NoReceita
            Else
                Cmd.Parameters("@No_Receita").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoLiquidacao) Then
                Cmd.Parameters("@No_TipoLiquidacao").Value = .NoTipoLiquidacao
            Else
                Cmd.Parameters("@No_TipoLiquidacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlTotal) Then
                Cmd.Parameters("@Vl_Total").Value = .VlTotal
            Else
                Cmd.Parameters("@Vl_Total").Value = Convert.DBNull
            End If

        End With

        ' ExecuteNonQuery's affected-row count is discarded, so an insert that touches no row
        ' raises nothing here.
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Updates a receita with the same thirteen fields and NULL rules as Incluir. The command comes
    ''' from _consultarComandoAtualizar, and which row is matched depends on that SQL's WHERE
    ''' clause.
    ''' </summary>
    Sub Alterar(ByRef BDados As BancoDeDados, ByRef ReceitaBO As ReceitaBO) Implements IReceitaDAL._alterar
        Dim Cmd As DbCommand
        Cmd = _consultarComandoAtualizar(BDados.Conexao)
        ' These mappings must stay the same as those in Incluir, so that a row written by either
        ' method reads back the same.
        With ReceitaBO
            If .CdCliente Then
                Cmd.Parameters("@Cd_Cliente").Value = .CdCliente
            Else
                Cmd.Parameters("@Cd_Cliente").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria Then
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If Not IsDBNull(.CdReceita) Then
                Cmd.Parameters("@Cd_Receita").Value = .CdReceita
            Else
                Cmd.Parameters("@Cd_Receita").Value = Convert.DBNull
            End If
            If Not IsDBNull(.CdSeqReceita) Then
                Cmd.Parameters("@Cd_SeqReceita").Value = .CdSeqReceita
            Else
                Cmd.Parameters("@Cd_SeqReceita").Value = Convert.DBNull
            End If
            If .DsReceita IsNot Nothing Then
                Cmd.Parameters("@Ds_Receita").Value = .DsReceita
            Else
                Cmd.Parameters("@Ds_Receita").Value = Convert.DBNull
            End If
            If .DtInclusao <> Nothing Then
                Cmd.Parameters("@Dt_Inclusao").Value = .DtInclusao
            Else
                Cmd.Parameters("@Dt_Inclusao").Value = Convert.DBNull
            End If
            If .DtLancamento <> Nothing Then
                Cmd.Parameters("@Dt_Lancamento").Value = .DtLancamento
            Else
                Cmd.Parameters("@Dt_Lancamento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcLancamentoFeitoPeloSistema) Then
                Cmd.Parameters("@Ic_LancamentoFeitoPeloSistema").Value = .IcLancamentoFeitoPeloSistema
            Else
                Cmd.Parameters("@Ic_LancamentoFeitoPeloSistema").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoNota) Then
                Cmd.Parameters("@No_Nota").Value = .NoNota
            Else
                Cmd.Parameters("@No_Nota").Value = Convert.DBNull
            End If
            If .NoReceita Then
                Cmd.Parameters("@No_Receita").Value = .NoReceita
            Else
                Cmd.Parameters("@No_Receita").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoLiquidacao) Then
                Cmd.Parameters("@No_TipoLiquidacao").Value = .NoTipoLiquidacao
            Else
                Cmd.Parameters("@No_TipoLiquidacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlTotal) Then
                Cmd.Parameters("@Vl_Total").Value = .VlTotal
            Else
                Cmd.Parameters("@Vl_Total").Value = Convert.DBNull
            End If

        End With
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the receita identified by owner and number. Unlike the other methods, zero keys are
    ''' sent as 0 and not NULL or left unbound.
    ''' </summary>
    Sub Excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As System.Int32, ByRef NoReceita As System.Int32) Implements IReceitaDAL._excluir
        Dim Cmd As DbCommand
        ' The helper takes the key values but only declares the parameters, so their values are
        ' set on the next lines.
        Cmd = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, NoReceita)
        With Cmd
            ' This assignment comes after the builder returns and before execution. Skipping it
            ' would leave the parameters without values and the command would fail.
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@No_Receita").Value = NoReceita
        End With
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the existence query yields a non-empty first value. Zero keys are left
    ''' unbound, as in Obter.
    ''' </summary>
    Function Existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As System.Int32, ByRef NoReceita As System.Int32) As Boolean Implements IReceitaDAL._existe
        Dim CmdString As String
        CmdString = ReceitaDALSQL._existeSQLSelect(CdPessoaUsuaria, NoReceita)
        Dim Cmd As New SqlCommand(CmdString, BDados.Conexao)
        ' ExecuteScalar's Object result is converted to String, so the check below compares text.
        Dim RegistroExiste As String
        If CdPessoaUsuaria Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoReceita Then
            With Cmd
                .Parameters.Add("@NoReceita", SqlDbType.Int)
                .Parameters("@NoReceita").Value = NoReceita
            End With
        End If
        Try
            RegistroExiste = Cmd.ExecuteScalar
            ' With no row, ExecuteScalar returns Nothing, and VB string comparison treats Nothing
            ' as equal to String.Empty. The result is then False, and any non-empty text gives
            ' True.
            If RegistroExiste <> String.Empty Then
                Existe = True
            Else
                Existe = False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs a parameterless scalar query and converts its result to Int32 on return.
    ''' </summary>
    Function ConsultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements IReceitaDAL._consultarIdentificador
        Dim CmdString As String
        CmdString = ReceitaDALSQL._consultarSQLSelectIdentificador()
        Dim Cmd As New SqlCommand(CmdString, BDados.Conexao)
        Try
            ' The scalar is converted to Int32 on return, so a result of Nothing, when no row
            ' comes back, becomes 0.
            Return Cmd.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Gets a sequence value from a parameterless scalar query. Converting the result to Integer
    ''' turns a missing row into 0.
    ''' </summary>
    Public Function _consultarSeqReceita(ByRef BDados As BancoDeDados) As Integer Implements IReceitaDAL._consultarSeqReceita
        Dim CmdString As String
        CmdString = ReceitaDALSQL._consultarSeqReceitaSQL()
        Dim Cmd As New SqlCommand(CmdString, BDados.Conexao)
        Try
            Return Cmd.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored checksum number for one receita, or 0 when the query yields NULL.
    ''' </summary>
    Public Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoReceita As Integer) As Integer Implements IReceitaDAL._obterNoCheckSum
        Dim CmdString As String
        CmdString = ReceitaDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NoReceita)
        Dim Cmd As New SqlCommand(CmdString, BDados.Conexao)
        If CdPessoaUsuaria Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoReceita Then
            With Cmd
                .Parameters.Add("@NoReceita", SqlDbType.Int)
                .Parameters("@NoReceita").Value = NoReceita
            End With
        End If

        Try
            ' The query runs twice, once to test for DBNull and once to return the value, so there
            ' are two round trips. If no row comes back, the first call gives Nothing, not DBNull,
            ' and the return converts it to 0.
            If (IsDBNull(Cmd.ExecuteScalar)) Then
                Return 0
            Else
                Return Cmd.ExecuteScalar
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the per-record checksum update for one receita. Only CdPessoaUsuaria and NoReceita are
    ''' read from ReceitaBO.
    ''' </summary>
    Sub AtualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ReceitaBO As ReceitaBO) Implements IReceitaDAL._atualizarCheckSumDeRegistroPAF
        Dim Cmd As DbCommand
        Cmd = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With ReceitaBO
            ' Zero keys are sent as NULL. The parameters are always declared by
            ' _obterComandoCheckSumDeRegistroPAF, so they are never left unbound.
            If .CdPessoaUsuaria Then
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .NoReceita Then
                Cmd.Parameters("@No_Receita").Value = .NoReceita
            Else
                Cmd.Parameters("@No_Receita").Value = Convert.DBNull

            End If
        End With
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-wide checksum update, which needs no parameters.
    ''' </summary>
    Sub AtualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IReceitaDAL._atualizarCheckSumDeTabelaPAF
        Dim Cmd As DbCommand
        Cmd = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the validation scalar equals 0, and False for any other value.
    ''' </summary>
    Function ValidarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IReceitaDAL._validarCheckSumDeTabelaPAF
        Dim CmdString As String
        CmdString = ReceitaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim Cmd As New SqlCommand(CmdString, BDados.Conexao)
        Dim CheckSumValido As Boolean = False
        Try
            ' The Object result is compared late-bound with 0. For example, 0 sets CheckSumValido
            ' and 3 leaves it False.
            If Cmd.ExecuteScalar = 0 Then CheckSumValido = True

            Return CheckSumValido
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same rule as ValidarCheckSumDeTabelaPAF, limited to one receita. Here both parameters are
    ''' always declared, so zero keys become NULL instead of being left out.
    ''' </summary>
    Function ValidarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ReceitaBO As ReceitaBO) As Boolean Implements IReceitaDAL._validarCheckSumDeRegistroPAF
        Dim CmdString As String
        CmdString = ReceitaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim Cmd As New SqlCommand(CmdString, BDados.Conexao)
        ' The size and source column mean nothing for a plain scalar call. They only keep the
        ' declaration in the same form as the private builders.
        Cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Cmd.Parameters.Add("@No_Receita", SqlDbType.Int, 10, "No_Receita")
        Dim CheckSumValido As Boolean
        With ReceitaBO
            If .CdPessoaUsuaria Then
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .NoReceita Then
                Cmd.Parameters("@No_Receita").Value = .NoReceita
            Else
                Cmd.Parameters("@No_Receita").Value = Convert.DBNull
            End If
        End With
        Try
            If Cmd.ExecuteScalar = 0 Then CheckSumValido = True

            Return CheckSumValido
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the counterpart amount for one receita as Decimal, with 0 when the query yields
    ''' NULL.
    ''' </summary>
    Public Function _obterContrapartida(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoReceita As Integer) As Decimal Implements IReceitaDAL._obterContrapartida
        Dim CmdString As String
        CmdString = ReceitaDALSQL._obterContrapartidaSQL()
        Dim Cmd As New SqlCommand(CmdString, BDados.Conexao)
        If CdPessoaUsuaria Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoReceita Then
            With Cmd
                .Parameters.Add("@NoReceita", SqlDbType.Int)
                .Parameters("@NoReceita").Value = NoReceita
            End With
        End If
        Try
            ' Like _obterNoCheckSum, this executes the query twice. A missing row returns Nothing,
            ' which converts to 0 on return.
            If (IsDBNull(Cmd.ExecuteScalar)) Then
                Return 0
            Else
                Return Cmd.ExecuteScalar
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Uses the same query text and bindings as _obterContrapartida. The result is converted to
    ''' Integer, with 0 when NULL.
    ''' </summary>
    Public Function _existeEstornoDeDespesa(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoReceita As Integer) As Integer Implements IReceitaDAL._existeEstornoDeDespesa
        Dim CmdString As String
        ' Because this SQL comes from _obterContrapartidaSQL, any change to that query also
        ' changes this method's result.
        CmdString = ReceitaDALSQL._obterContrapartidaSQL()
        Dim Cmd As New SqlCommand(CmdString, BDados.Conexao)
        If CdPessoaUsuaria Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoReceita Then
            With Cmd
                .Parameters.Add("@NoReceita", SqlDbType.Int)
                .Parameters("@NoReceita").Value = NoReceita
            End With
        End If
        Try
            If (IsDBNull(Cmd.ExecuteScalar)) Then
                Return 0
            Else
                Return Cmd.ExecuteScalar
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns a reader of the keys used to delete bank-account entries tied to this receita. The
    ''' three methods that follow share this pattern, each with its own SQL text.
    ''' </summary>
    Public Function _obterChavesParaExclusaoLancamentoContaBancaria(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoReceita As Integer) As DbDataReader Implements IReceitaDAL._obterChavesParaExclusaoLancamentoContaBancaria
        Dim CmdString As String
        CmdString = ReceitaDALSQL._obterChavesParaExclusaoLancamentoContaBancariaSQL()
        Dim Cmd As New SqlCommand(CmdString, BDados.Conexao)
        If CdPessoaUsuaria Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoReceita Then
            With Cmd
                .Parameters.Add("@NoReceita", SqlDbType.Int)
                .Parameters("@NoReceita").Value = NoReceita
            End With
        End If
        Try
            ' The reader is handed to the caller, who must close it. The same connection cannot
            ' run another command while it is open.
            Return Cmd.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same binding and ownership rules as _obterChavesParaExclusaoLancamentoContaBancaria, but for
    ''' person current-account entries.
    ''' </summary>
    Public Function _obterChavesParaExclusaoLancamentoContaCorrentePessoa(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoReceita As Integer) As DbDataReader Implements IReceitaDAL._obterChavesParaExclusaoLancamentoContaCorrentePessoa
        Dim CmdString As String
        CmdString = ReceitaDALSQL._obterChavesParaExclusaoLancamentoContaCorrentePessoaSQL()
        Dim Cmd As New SqlCommand(CmdString, BDados.Conexao)
        If CdPessoaUsuaria Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoReceita Then
            With Cmd
                .Parameters.Add("@NoReceita", SqlDbType.Int)
                .Parameters("@NoReceita").Value = NoReceita
            End With
        End If
        Try
            Return Cmd.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same pattern, returning the keys of cash entries tied to the receita. Zero keys are left
    ''' unbound.
    ''' </summary>
    Public Function _obterChavesParaExclusaoLancamentoCaixa(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoReceita As Integer) As DbDataReader Implements IReceitaDAL._obterChavesParaExclusaoLancamentoCaixa
        Dim CmdString As String
        CmdString = ReceitaDALSQL._obterChavesParaExclusaoLancamentoCaixaSQL()
        Dim Cmd As New SqlCommand(CmdString, BDados.Conexao)
        If CdPessoaUsuaria Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoReceita Then
            With Cmd
                .Parameters.Add("@NoReceita", SqlDbType.Int)
                .Parameters("@NoReceita").Value = NoReceita
            End With
        End If
        Try
            Return Cmd.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same pattern, returning the keys of receivables tied to the receita. The caller closes the
    ''' reader.
    ''' </summary>
    Public Function _obterChavesParaExclusaoContaAReceber(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoReceita As Integer) As DbDataReader Implements IReceitaDAL._obterChavesParaExclusaoContaAReceber
        Dim CmdString As String
        CmdString = ReceitaDALSQL._obterChavesParaExclusaoContaAReceberSQL()
        Dim Cmd As New SqlCommand(CmdString, BDados.Conexao)
        If CdPessoaUsuaria Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoReceita Then
            With Cmd
                .Parameters.Add("@NoReceita", SqlDbType.Int)
                .Parameters("@NoReceita").Value = NoReceita
            End With
        End If
        Try
            Return Cmd.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Declares the insert command's thirteen parameters with types and sizes but no values.
    ''' Incluir then fills every one of them.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim CmdString As String
        CmdString = ReceitaDALSQL._consultarSQLInsert()
        Dim Cmd As New SqlCommand(CmdString, conexao)
        Cmd.Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
        Cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Cmd.Parameters.Add("@Cd_Receita", SqlDbType.Int, 10, "Cd_Receita")
        Cmd.Parameters.Add("@Cd_SeqReceita", SqlDbType.Int, 10, "Cd_SeqReceita")
        ' For VarChar, Size limits the value sent, so a description longer than 60 characters is
        ' cut to 60 before reaching the server.
        Cmd.Parameters.Add("@Ds_Receita", SqlDbType.VarChar, 60, "Ds_Receita")
        Cmd.Parameters.Add("@Dt_Inclusao", SqlDbType.DateTime, 10, "Dt_Inclusao")
        Cmd.Parameters.Add("@Dt_Lancamento", SqlDbType.DateTime, 10, "Dt_Lancamento")
        ' The fourth argument sets SourceColumn, which only a DataAdapter uses. Here all values
        ' are assigned directly.
        Cmd.Parameters.Add("@Ic_LancamentoFeitoPeloSistema", SqlDbType.Bit, 6, "Ic_LancamentoFeitoPeloSistema")
        Cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Cmd.Parameters.Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")
        Cmd.Parameters.Add("@No_Receita", SqlDbType.Int, 10, "No_Receita")
        Cmd.Parameters.Add("@No_TipoLiquidacao", SqlDbType.Int, 10, "No_TipoLiquidacao")
        ' Precision and Scale are not set, so SqlClient infers them from each assigned decimal
        ' value.
        Cmd.Parameters.Add("@Vl_Total", SqlDbType.Decimal, 15, "Vl_Total")
        Return Cmd
    End Function

    ''' <summary>
    ''' Must declare the same names and types as _consultarComandoIncluir, because Alterar assigns
    ''' values using the same keys as Incluir.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim CmdString As String
        CmdString = ReceitaDALSQL._consultarSQLUpdate()
        Dim Cmd As New SqlCommand(CmdString, conexao)
        Cmd.Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
        Cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Cmd.Parameters.Add("@Cd_Receita", SqlDbType.Int, 10, "Cd_Receita")
        Cmd.Parameters.Add("@Cd_SeqReceita", SqlDbType.Int, 10, "Cd_SeqReceita")
        Cmd.Parameters.Add("@Ds_Receita", SqlDbType.VarChar, 60, "Ds_Receita")
        Cmd.Parameters.Add("@Dt_Inclusao", SqlDbType.DateTime, 10, "Dt_Inclusao")
        Cmd.Parameters.Add("@Dt_Lancamento", SqlDbType.DateTime, 10, "Dt_Lancamento")
        Cmd.Parameters.Add("@Ic_LancamentoFeitoPeloSistema", SqlDbType.Bit, 6, "Ic_LancamentoFeitoPeloSistema")
        Cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Cmd.Parameters.Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")
        Cmd.Parameters.Add("@No_Receita", SqlDbType.Int, 10, "No_Receita")
        Cmd.Parameters.Add("@No_TipoLiquidacao", SqlDbType.Int, 10, "No_TipoLiquidacao")
        Cmd.Parameters.Add("@Vl_Total", SqlDbType.Decimal, 15, "Vl_Total")
        Return Cmd
    End Function

    ''' <summary>
    ''' The key arguments are not used here. The caller assigns them to the two declared parameters.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef NoReceita As Integer) As DbCommand
        Dim CmdString As String
        CmdString = ReceitaDALSQL._consultarSQLDelete()
        Dim Cmd As New SqlCommand(CmdString, conexao)
        Cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Cmd.Parameters.Add("@No_Receita", SqlDbType.Int, 10, "No_Receita")
        Return Cmd
    End Function

    ''' <summary>
    ''' Declares the two key parameters for the per-record checksum update.
    ''' AtualizarCheckSumDeRegistroPAF fills them.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim CmdString As String
        CmdString = ReceitaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim Cmd As New SqlCommand(CmdString, conexao)
        Cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Cmd.Parameters.Add("@No_Receita", SqlDbType.Int, 10, "No_Receita")
        Return Cmd
    End Function

    ''' <summary>
    ''' Builds the table-wide checksum update with no parameters, so it can run as soon as it is
    ''' built.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim CmdString As String
        CmdString = ReceitaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim Cmd As New SqlCommand(CmdString, conexao)
        Return Cmd
    End Function

End Class
