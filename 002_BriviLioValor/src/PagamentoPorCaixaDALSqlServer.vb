' Reads and writes cash-payment rows in SQL Server for the IPagamentoPorCaixaDAL contract, and
' keeps per-row and per-table checksums for those rows. Each method that touches the database
' takes a BancoDeDados, gets its SQL text from the imported PagamentoPorCaixaDALSQL helpers,
' builds a SqlCommand on the shared connection, binds parameters and runs it. Lookups treat 0 and
' an unset Date as "not given" and bind only the other key parts, while writes send those same
' values as DBNull. Each method that executes a command wraps a SqlException in
' ExecuteSqlException and rethrows any other exception. Readers are returned open, so the caller
' owns and must close them.
Imports System.Data.SqlClient
Imports BriviLio.Valor.PagamentoPorCaixaDALSQL
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.Common
''' <summary>
''' Rows are addressed by four values, CdPagamento, CdPessoaUsuaria, DtLancamento and
''' NoLancamentoCaixaGeral, which every keyed method passes in that same order to its SQL builder.
''' </summary>
Public Class PagamentoPorCaixaDALSqlServer
    Implements IPagamentoPorCaixaDAL

    Private Function __consultar(ByRef BDados As BancoDeDados,
                                Optional ByVal CdPagamento As Integer = 0,
                                Optional ByVal CdPessoaUsuaria As Integer = 0,
                                Optional ByVal DtLancamento As Date = Nothing,
                                Optional ByVal NoLancamentoCaixaGeral As Integer = 0) As DbDataReader Implements IPagamentoPorCaixaDAL._consultar

        ' The same four arguments go to _consultarSQLSelect, so the placeholders in that text must
        ' match the parameters bound below one for one; a placeholder with no bound parameter
        ' fails when the command runs.
        Dim strSQL As String = _consultarSQLSelect(CdPagamento, CdPessoaUsuaria, DtLancamento, NoLancamentoCaixaGeral)
        ' CType to SqlConnection means BDados.Conexao must really be a SqlConnection; any other
        ' DbConnection throws InvalidCastException here, before the Try block.
        Dim Comando As New SqlCommand(strSQL, CType(BDados.Conexao, SqlConnection))

        If CdPagamento <> 0 Then
            With Comando
                .Parameters.Add("@CdPagamento", SqlDbType.Int)
                .Parameters("@CdPagamento").Value = CdPagamento
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' A Date left out arrives as Nothing, that is DateTime.MinValue, which this test treats as
        ' absent; a real date, even at midnight, is still bound.
        If DtLancamento <> Nothing Then
            With Comando
                .Parameters.Add("@DtLancamento", SqlDbType.DateTime)
                .Parameters("@DtLancamento").Value = DtLancamento
            End With
        End If
        If NoLancamentoCaixaGeral <> 0 Then
            With Comando
                .Parameters.Add("@NoLancamentoCaixaGeral", SqlDbType.Int)
                .Parameters("@NoLancamentoCaixaGeral").Value = NoLancamentoCaixaGeral
            End With
        End If

        Dim drX As DbDataReader

        ' The reader is handed back still open and the command is not kept, so closing the reader
        ' is the caller's job.
        Try
            drX = Comando.ExecuteReader()
            Return drX
        Catch ex As SqlException
            ' The original SqlException stays as InnerException, while
            ' ParaString.MergeSqlEParametro builds the new message from the command and the SQL
            ' error.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Follows the same binding rules as __consultar, with SQL from _obterSQLSelect. The arguments
    ''' are ByRef but are never reassigned, so callers see no change to them.
    ''' </summary>
    Private Function __obter(ByRef BDados As BancoDeDados,
                                ByRef CdPagamento As Integer,
                                ByRef CdPessoaUsuaria As Integer,
                                ByRef DtLancamento As Date,
                                ByRef NoLancamentoCaixaGeral As Integer) As DbDataReader Implements IPagamentoPorCaixaDAL._obter

        Dim strSQL As String = _obterSQLSelect(CdPagamento, CdPessoaUsuaria, DtLancamento, NoLancamentoCaixaGeral)
        Dim Comando As New SqlCommand(strSQL, CType(BDados.Conexao, SqlConnection))

        If CdPagamento <> 0 Then
            With Comando
                .Parameters.Add("@CdPagamento", SqlDbType.Int)
                .Parameters("@CdPagamento").Value = CdPagamento
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If DtLancamento <> Nothing Then
            With Comando
                .Parameters.Add("@DtLancamento", SqlDbType.DateTime)
                .Parameters("@DtLancamento").Value = DtLancamento
            End With
        End If
        If NoLancamentoCaixaGeral <> 0 Then
            With Comando
                .Parameters.Add("@NoLancamentoCaixaGeral", SqlDbType.Int)
                .Parameters("@NoLancamentoCaixaGeral").Value = NoLancamentoCaixaGeral
            End With
        End If

        Dim drX As DbDataReader

        Try
            drX = Comando.ExecuteReader()
            Return drX
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Inserts one row from the business object. Unlike the lookups, every parameter is always
    ''' bound: a zero number or an unset Date is written as DBNull, so that column becomes NULL
    ''' rather than 0 or year 1.
    ''' </summary>
    Private Sub __incluir(ByRef BDados As BancoDeDados,
                            ByRef PagamentoPorCaixaBO As PagamentoPorCaixaBO) Implements IPagamentoPorCaixaDAL._incluir

        Dim Comando As DbCommand

        ' The builder declares all five parameters, so the lines below only set values. A new
        ' placeholder in the insert SQL needs an Add there and an assignment here, because
        ' assigning by a name that is not in the collection throws.
        Comando = _consultarComandoIncluir(BDados.Conexao)

        With PagamentoPorCaixaBO
            ' For example, a BO with CdPagamento = 0 and NoLancamentoCaixaGeral = 12 writes NULL
            ' to Cd_Pagamento and 12 to No_LancamentoCaixaGeral.
            If .CdPagamento <> 0 Then
                Comando.Parameters("@Cd_Pagamento").Value = .CdPagamento
            Else
                Comando.Parameters("@Cd_Pagamento").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .DtLancamento <> Nothing Then
                Comando.Parameters("@Dt_Lancamento").Value = .DtLancamento
            Else
                Comando.Parameters("@Dt_Lancamento").Value = Convert.DBNull
            End If
            ' IcSincronizado is tested with IsDBNull rather than against zero, so a zero or False
            ' flag is stored as it is; only DBNull becomes NULL.
            If Not IsDBNull(.IcSincronizado) Then
                Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NoLancamentoCaixaGeral <> 0 Then
                Comando.Parameters("@No_LancamentoCaixaGeral").Value = .NoLancamentoCaixaGeral
            Else
                Comando.Parameters("@No_LancamentoCaixaGeral").Value = Convert.DBNull
            End If
        End With

        ' The affected-row count is not checked, so the method returns normally whether the
        ' statement touched one row or none.
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Updates a row using the same field-to-parameter mapping and DBNull rules as __incluir. The
    ''' SQL from _consultarSQLUpdate decides which row changes.
    ''' </summary>
    Private Sub __alterar(ByRef BDados As BancoDeDados,
                            ByRef PagamentoPorCaixaBO As PagamentoPorCaixaBO) Implements IPagamentoPorCaixaDAL._alterar

        Dim Comando As DbCommand

        ' The update builder declares the same five names as the insert builder; each assignment
        ' below relies on those names being present.
        Comando = _consultarComandoAtualizar(BDados.Conexao)

        With PagamentoPorCaixaBO
            If .CdPagamento <> 0 Then
                Comando.Parameters("@Cd_Pagamento").Value = .CdPagamento
            Else
                Comando.Parameters("@Cd_Pagamento").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .DtLancamento <> Nothing Then
                Comando.Parameters("@Dt_Lancamento").Value = .DtLancamento
            Else
                Comando.Parameters("@Dt_Lancamento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NoLancamentoCaixaGeral <> 0 Then
                Comando.Parameters("@No_LancamentoCaixaGeral").Value = .NoLancamentoCaixaGeral
            Else
                Comando.Parameters("@No_LancamentoCaixaGeral").Value = Convert.DBNull
            End If
        End With

        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Deletes by the four key values. Unlike insert and update, the values are bound as given,
    ''' with no DBNull mapping, so every part must hold the real stored value. An unset Date lies
    ''' outside the range SqlDbType.DateTime accepts.
    ''' </summary>
    Private Sub __excluir(ByRef BDados As BancoDeDados,
                            ByRef CdPagamento As Integer,
                            ByRef CdPessoaUsuaria As Integer,
                            ByRef DtLancamento As Date,
                            ByRef NoLancamentoCaixaGeral As Integer) Implements IPagamentoPorCaixaDAL._excluir

        Dim Comando As DbCommand

        Comando = _consultarComandoExcluir(BDados.Conexao, CdPagamento, CdPessoaUsuaria, DtLancamento, NoLancamentoCaixaGeral)

        ' These names were declared by _consultarComandoExcluir; assigning by a name that is not
        ' in the collection throws.
        Comando.Parameters("@Cd_Pagamento").Value = CdPagamento
        Comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        Comando.Parameters("@Dt_Lancamento").Value = DtLancamento
        Comando.Parameters("@No_LancamentoCaixaGeral").Value = NoLancamentoCaixaGeral

        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub


    ''' <summary>
    ''' Reports whether any row matches the filters that are set, binding parameters the same way as
    ''' __consultar, with SQL from _existeSQLSelect.
    ''' </summary>
    Private Function __existe(ByRef BDados As BancoDeDados,
                                ByRef CdPagamento As Integer,
                                ByRef CdPessoaUsuaria As Integer,
                                ByRef DtLancamento As Date,
                                ByRef NoLancamentoCaixaGeral As Integer) As Boolean Implements IPagamentoPorCaixaDAL._existe

        Dim strSQL As String = _existeSQLSelect(CdPagamento, CdPessoaUsuaria, DtLancamento, NoLancamentoCaixaGeral)
        Dim Comando As New SqlCommand(strSQL, CType(BDados.Conexao, SqlConnection))
        Dim strResultado As String

        If CdPagamento <> 0 Then
            With Comando
                .Parameters.Add("@CdPagamento", SqlDbType.Int)
                .Parameters("@CdPagamento").Value = CdPagamento
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If DtLancamento <> Nothing Then
            With Comando
                .Parameters.Add("@DtLancamento", SqlDbType.DateTime)
                .Parameters("@DtLancamento").Value = DtLancamento
            End With
        End If
        If NoLancamentoCaixaGeral <> 0 Then
            With Comando
                .Parameters.Add("@NoLancamentoCaixaGeral", SqlDbType.Int)
                .Parameters("@NoLancamentoCaixaGeral").Value = NoLancamentoCaixaGeral
            End With
        End If

        Try
            ' The first column of the first row is converted to String. With no rows,
            ' ExecuteScalar yields Nothing, and VB string comparison treats Nothing as empty, so
            ' the result is False. Any non-empty text, such as "1", gives True.
            strResultado = CType(Comando.ExecuteScalar, String)
            If strResultado <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Runs the parameterless query from _consultarSQLSelectIdentificador and returns its single
    ''' scalar converted to Integer.
    ''' </summary>
    Private Function __consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IPagamentoPorCaixaDAL._consultarIdentificador

        Dim strSQL As String = _consultarSQLSelectIdentificador()
        Dim Comando As New SqlCommand(strSQL, CType(BDados.Conexao, SqlConnection))

        Try
            Return CType(Comando.ExecuteScalar, Integer)
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the stored checksum number for the row matched by the filters that are set, binding
    ''' parameters as __consultar does. The result is 0 when the query yields DBNull.
    ''' </summary>
    Private Function __obterNoCheckSum(ByRef BDados As BancoDeDados,
                                        ByRef CdPagamento As Integer,
                                        ByRef CdPessoaUsuaria As Integer,
                                        ByRef DtLancamento As Date,
                                        ByRef NoLancamentoCaixaGeral As Integer) As Integer Implements IPagamentoPorCaixaDAL._obterNoCheckSum

        Dim strSQL As String = _obterNoCheckSumSQLSelect(CdPagamento, CdPessoaUsuaria, DtLancamento, NoLancamentoCaixaGeral)
        Dim Comando As New SqlCommand(strSQL, CType(BDados.Conexao, SqlConnection))

        If CdPagamento <> 0 Then
            With Comando
                .Parameters.Add("@CdPagamento", SqlDbType.Int)
                .Parameters("@CdPagamento").Value = CdPagamento
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If DtLancamento <> Nothing Then
            With Comando
                .Parameters.Add("@DtLancamento", SqlDbType.DateTime)
                .Parameters("@DtLancamento").Value = DtLancamento
            End With
        End If
        If NoLancamentoCaixaGeral <> 0 Then
            With Comando
                .Parameters.Add("@NoLancamentoCaixaGeral", SqlDbType.Int)
                .Parameters("@NoLancamentoCaixaGeral").Value = NoLancamentoCaixaGeral
            End With
        End If

        Try
            ' ExecuteScalar runs here to test for DBNull and runs again below to read the value,
            ' so a non-null result costs two round trips. With no rows the result is Nothing,
            ' which is not DBNull, and converting Nothing to Integer also gives 0.
            If IsDBNull(Comando.ExecuteScalar) Then
                Return 0
            Else
                Return CType(Comando.ExecuteScalar, Integer)
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Updates the stored checksum of one row, identified by the business object's four key values.
    ''' As in __incluir, zeros and an unset Date are sent as DBNull. IcSincronizado is not bound
    ''' here.
    ''' </summary>
    Private Sub __atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                            ByRef PagamentoPorCaixaBO As PagamentoPorCaixaBO) Implements IPagamentoPorCaixaDAL._atualizarCheckSumDeRegistroPAF

        Dim Comando As DbCommand

        ' _obterComandoCheckSumDeRegistroPAF declares only the four key parameters, so only those
        ' four are assigned below.
        Comando = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With PagamentoPorCaixaBO
            If .CdPagamento <> 0 Then
                Comando.Parameters("@Cd_Pagamento").Value = .CdPagamento
            Else
                Comando.Parameters("@Cd_Pagamento").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .DtLancamento <> Nothing Then
                Comando.Parameters("@Dt_Lancamento").Value = .DtLancamento
            Else
                Comando.Parameters("@Dt_Lancamento").Value = Convert.DBNull
            End If
            If .NoLancamentoCaixaGeral <> 0 Then
                Comando.Parameters("@No_LancamentoCaixaGeral").Value = .NoLancamentoCaixaGeral
            Else
                Comando.Parameters("@No_LancamentoCaixaGeral").Value = Convert.DBNull
            End If
        End With

        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Runs the table-level checksum update from _selectUpDateCheckSumDeTabelaPAFSQL on the shared
    ''' connection. The command has no parameters.
    ''' </summary>
    Private Sub __atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IPagamentoPorCaixaDAL._atualizarCheckSumDeTabelaPAF

        Dim Comando As DbCommand

        Comando = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the scalar from _selectValidarCheckSumDeTabelaPAFSQL equals 0; any
    ''' other value gives False.
    ''' </summary>
    Private Function __validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IPagamentoPorCaixaDAL._validarCheckSumDeTabelaPAF

        Dim strSQL As String = _selectValidarCheckSumDeTabelaPAFSQL()
        Dim Comando As New SqlCommand(strSQL, CType(BDados.Conexao, SqlConnection))
        Dim I As Boolean = False

        Try
            ' The Object from ExecuteScalar is compared with 0 through late binding, which needs
            ' Option Strict Off in this file.
            If Comando.ExecuteScalar = 0 Then
                I = True
            End If
            Return I
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Private Function __validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                                    ByRef PagamentoPorCaixaBO As PagamentoPorCaixaBO) As Boolean Implements IPagamentoPorCaixaDAL._validarCheckSumDeRegistroPAF

        Dim strSQL As String = _selectValidarCheckSumDeRegistroPAFSQL()
        Dim Comando As New SqlCommand(strSQL, CType(BDados.Conexao, SqlConnection))
        Dim I As Boolean

        ' The parameters are declared inline here, not by a builder, with the same names, types
        ' and source columns as _obterComandoCheckSumDeRegistroPAF.
        With Comando
            .Parameters.Add("@Cd_Pagamento", SqlDbType.Int, 10, "Cd_Pagamento")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Dt_Lancamento", SqlDbType.DateTime, 10, "Dt_Lancamento")
            .Parameters.Add("@No_LancamentoCaixaGeral", SqlDbType.Int, 10, "No_LancamentoCaixaGeral")
        End With

        With PagamentoPorCaixaBO
            If .CdPagamento <> 0 Then
                Comando.Parameters("@Cd_Pagamento").Value = .CdPagamento
            Else
                Comando.Parameters("@Cd_Pagamento").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .DtLancamento <> Nothing Then
                Comando.Parameters("@Dt_Lancamento").Value = .DtLancamento
            Else
                Comando.Parameters("@Dt_Lancamento").Value = Convert.DBNull
            End If
            If .NoLancamentoCaixaGeral <> 0 Then
                Comando.Parameters("@No_LancamentoCaixaGeral").Value = .NoLancamentoCaixaGeral
            Else
                Comando.Parameters("@No_LancamentoCaixaGeral").Value = Convert.DBNull
            End If
        End With

        Try
            If Comando.ExecuteScalar = 0 Then
                I = True
            End If
            Return I
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Creates the insert command with all five typed parameters declared but no values; __incluir
    ''' fills them in. The source-column names matter only to data-adapter use, because this file
    ''' assigns values directly.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        Dim strSQL As String = _consultarSQLInsert()
        Dim Comando As New SqlCommand(strSQL, CType(conexao, SqlConnection))

        With Comando
            ' Int parameters use size 10 and the bit flag uses size 6; the names must match the
            ' placeholders that _consultarSQLInsert writes.
            .Parameters.Add("@Cd_Pagamento", SqlDbType.Int, 10, "Cd_Pagamento")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Dt_Lancamento", SqlDbType.DateTime, 10, "Dt_Lancamento")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_LancamentoCaixaGeral", SqlDbType.Int, 10, "No_LancamentoCaixaGeral")
        End With

        Return Comando

    End Function

    ''' <summary>
    ''' Declares the same parameter set as the insert builder, paired with the SQL from
    ''' _consultarSQLUpdate. __alterar depends on these names matching exactly.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        Dim strSQL As String = _consultarSQLUpdate()
        Dim Comando As New SqlCommand(strSQL, CType(conexao, SqlConnection))

        With Comando
            .Parameters.Add("@Cd_Pagamento", SqlDbType.Int, 10, "Cd_Pagamento")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Dt_Lancamento", SqlDbType.DateTime, 10, "Dt_Lancamento")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_LancamentoCaixaGeral", SqlDbType.Int, 10, "No_LancamentoCaixaGeral")
        End With

        Return Comando

    End Function

    ''' <summary>
    ''' Declares the four key parameters for the SQL from _consultarSQLDelete; __excluir sets their
    ''' values afterwards.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection,
                                              ByRef CdPagamento As Integer,
                                              ByRef CdPessoaUsuaria As Integer,
                                              ByRef DtLancamento As Date,
                                              ByRef NoLancamentoCaixaGeral As Integer) As DbCommand

        Dim strSQL As String = _consultarSQLDelete()
        Dim Comando As New SqlCommand(strSQL, CType(conexao, SqlConnection))

        With Comando
            .Parameters.Add("@Cd_Pagamento", SqlDbType.Int, 10, "Cd_Pagamento")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Dt_Lancamento", SqlDbType.DateTime, 10, "Dt_Lancamento")
            .Parameters.Add("@No_LancamentoCaixaGeral", SqlDbType.Int, 10, "No_LancamentoCaixaGeral")
        End With

        Return Comando

    End Function


    ''' <summary>
    ''' Builds the per-row checksum update with the four key parameters and no IcSincronizado;
    ''' __atualizarCheckSumDeRegistroPAF fills in the values.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand

        Dim strSQL As String = _selectUpDateCheckSumDeRegistroPAFSQL()
        Dim Comando As New SqlCommand(strSQL, CType(conexao, SqlConnection))

        With Comando
            .Parameters.Add("@Cd_Pagamento", SqlDbType.Int, 10, "Cd_Pagamento")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Dt_Lancamento", SqlDbType.DateTime, 10, "Dt_Lancamento")
            .Parameters.Add("@No_LancamentoCaixaGeral", SqlDbType.Int, 10, "No_LancamentoCaixaGeral")
        End With

        Return Comando

    End Function

    ''' <summary>
    ''' Wraps the table checksum SQL in a command with no parameters, so that SQL must not reference
    ''' any placeholder.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand

        Dim strSQL As String = _selectUpDateCheckSumDeTabelaPAFSQL()
        Dim Comando As New SqlCommand(strSQL, CType(conexao, SqlConnection))


        Return Comando

    End Function

End Class
