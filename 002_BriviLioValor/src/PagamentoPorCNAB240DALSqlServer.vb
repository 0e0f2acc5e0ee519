' Reads and writes rows identified by five integer keys: CdArquivoCNAB240, CdLoteArquivoCNAB240,
' CdPagamento, CdPessoaUsuaria and NoRegistroLoteArquivoCNAB240. The commands run on SQL Server
' over the connection held by a BancoDeDados. Each public operation gets its SQL text from
' PagamentoPorCNAB240DALSQL, binds the keys as Int parameters and executes the command. It returns
' an open reader, a value derived from a scalar, or nothing. A key equal to 0 (the Nothing value
' of Int32) is left out of lookups and stored as NULL by inserts and updates, but Excluir binds it
' as the value it is. Every SqlException raised while executing is rethrown as
' ExecuteSqlException.
Imports System.Data.Common
Imports BriviLio.Valor.Comum.Conversor
''' <summary>
''' Implements IPagamentoPorCNAB240DAL for SQL Server. It keeps no fields, so each call works only
''' on the connection passed in through BDados. Commands created here are not disposed by this
''' class, and returned readers stay open until the caller closes them.
''' </summary>
Public Class PagamentoPorCNAB240DALSqlServer
    Implements IPagamentoPorCNAB240DAL
    Private Function Reader_consultar(ByRef BDados As BancoDeDados,
                                      Optional CdArquivoCNAB240 As Int32 = Nothing,
                                      Optional CdLoteArquivoCNAB240 As Int32 = Nothing,
                                      Optional CdPagamento As Int32 = Nothing,
                                      Optional CdPessoaUsuaria As Int32 = Nothing,
                                      Optional NoRegistroLoteArquivoCNAB240 As Int32 = Nothing) As DbDataReader Implements IPagamentoPorCNAB240DAL._consultar

        ' The same five values go to the SQL builder and to the checks below, which keeps the
        ' placeholders in the text and the bound parameters in step.
        Dim SQL As String = PagamentoPorCNAB240DALSQL._consultarSQLSelect(CdArquivoCNAB240, CdLoteArquivoCNAB240, CdPagamento, CdPessoaUsuaria, NoRegistroLoteArquivoCNAB240)


        ' SqlCommand takes a SqlConnection, so BDados.Conexao has to be a SQL Server connection at
        ' runtime.
        Dim Cmd As New Data.SqlClient.SqlCommand(SQL, BDados.Conexao)
        ' Comparing an Int32 with Nothing compares it with 0, so only a zero key is skipped;
        ' negative values are still bound.
        If CdArquivoCNAB240 <> Nothing Then
            With Cmd
                .Parameters.Add("@CdArquivoCNAB240", SqlDbType.Int)
                .Parameters("@CdArquivoCNAB240").Value = CdArquivoCNAB240
            End With
        End If
        If CdLoteArquivoCNAB240 <> Nothing Then
            With Cmd
                .Parameters.Add("@CdLoteArquivoCNAB240", SqlDbType.Int)
                .Parameters("@CdLoteArquivoCNAB240").Value = CdLoteArquivoCNAB240
            End With
        End If
        If CdPagamento <> Nothing Then
            With Cmd
                .Parameters.Add("@CdPagamento", SqlDbType.Int)
                .Parameters("@CdPagamento").Value = CdPagamento
            End With
        End If
        If CdPessoaUsuaria <> Nothing Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoRegistroLoteArquivoCNAB240 <> Nothing Then
            With Cmd
                .Parameters.Add("@NoRegistroLoteArquivoCNAB240", SqlDbType.Int)
                .Parameters("@NoRegistroLoteArquivoCNAB240").Value = NoRegistroLoteArquivoCNAB240
            End With
        End If

        ' ExecuteReader needs BDados.Conexao to be open already. The returned reader keeps the
        ' connection busy until the caller closes it.
        Try
            Return Cmd.ExecuteReader
        Catch ex As SqlClient.SqlException
            ' The original SqlException is kept as the inner exception, and the message comes from
            ' ParaString.MergeSqlEParametro, built from the command and the error. Exceptions of
            ' any other type are not wrapped.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Inserts one row from the business object, binding all five columns on every call. A property
    ''' equal to 0 is written as DBNull, so a row inserted with CdPessoaUsuaria = 0 gets NULL in
    ''' that column, not 0.
    ''' </summary>
    Private Sub Incluir(ByRef BDados As BancoDeDados, ByRef PagamentoPorCNAB240BO As PagamentoPorCNAB240BO) Implements IPagamentoPorCNAB240DAL._incluir
        Dim Cmd As DbCommand
        ' The command comes back with the five @Cd_/@No_ parameters already declared, and only
        ' their values are set here. The names used below must match those in
        ' _consultarComandoIncluir exactly, because looking up a parameter name that is not in the
        ' collection throws.
        Cmd = _consultarComandoIncluir(BDados.Conexao)
        With PagamentoPorCNAB240BO
            If .CdArquivoCNAB240 <> Nothing Then
                Cmd.Parameters("@Cd_ArquivoCNAB240").Value = .CdArquivoCNAB240
            Else
                Cmd.Parameters("@Cd_ArquivoCNAB240").Value = Convert.DBNull
            End If
            If .CdLoteArquivoCNAB240 <> Nothing Then
                Cmd.Parameters("@Cd_LoteArquivoCNAB240").Value = .CdLoteArquivoCNAB240
            Else
                Cmd.Parameters("@Cd_LoteArquivoCNAB240").Value = Convert.DBNull
            End If
            If .CdPagamento <> Nothing Then
                Cmd.Parameters("@Cd_Pagamento").Value = .CdPagamento
            Else
                Cmd.Parameters("@Cd_Pagamento").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> Nothing Then
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .NoRegistroLoteArquivoCNAB240 <> Nothing Then
                Cmd.Parameters("@No_RegistroLoteArquivoCNAB240").Value = .NoRegistroLoteArquivoCNAB240
            Else
                Cmd.Parameters("@No_RegistroLoteArquivoCNAB240").Value = Convert.DBNull
            End If
        End With

        ' A key or constraint violation raised by the insert reaches the caller as
        ' ExecuteSqlException.
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
    ''' <summary>
    ''' Updates a row from the business object, turning zero values into NULL the same way Incluir
    ''' does. The text from PagamentoPorCNAB240DALSQL._consultarSQLUpdate decides which of the five
    ''' parameters select the row and which are written.
    ''' </summary>
    Private Sub Alterar(ByRef BDados As BancoDeDados, ByRef PagamentoPorCNAB240BO As PagamentoPorCNAB240BO) Implements IPagamentoPorCNAB240DAL._alterar
        Dim Cmd As DbCommand
        ' _consultarComandoAtualizar declares the parameters with the same names as the insert
        ' command, so the value assignments below mirror those in Incluir.
        Cmd = _consultarComandoAtualizar(BDados.Conexao)
        With PagamentoPorCNAB240BO
            If .CdArquivoCNAB240 <> Nothing Then
                Cmd.Parameters("@Cd_ArquivoCNAB240").Value = .CdArquivoCNAB240
            Else
                Cmd.Parameters("@Cd_ArquivoCNAB240").Value = Convert.DBNull
            End If
            If .CdLoteArquivoCNAB240 <> Nothing Then
                Cmd.Parameters("@Cd_LoteArquivoCNAB240").Value = .CdLoteArquivoCNAB240
            Else
                Cmd.Parameters("@Cd_LoteArquivoCNAB240").Value = Convert.DBNull
            End If
            If .CdPagamento <> Nothing Then
                Cmd.Parameters("@Cd_Pagamento").Value = .CdPagamento
            Else
                Cmd.Parameters("@Cd_Pagamento").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> Nothing Then
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .NoRegistroLoteArquivoCNAB240 <> Nothing Then
                Cmd.Parameters("@No_RegistroLoteArquivoCNAB240").Value = .NoRegistroLoteArquivoCNAB240
            Else
                Cmd.Parameters("@No_RegistroLoteArquivoCNAB240").Value = Convert.DBNull
            End If
        End With

        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
    ''' <summary>
    ''' Deletes by all five keys as given. Unlike Incluir and Alterar, a zero key is bound as the
    ''' integer 0 rather than DBNull, so passing 0 sends the value 0 to the delete SQL.
    ''' </summary>
    Private Sub Excluir(ByRef BDados As BancoDeDados,
                        ByRef CdArquivoCNAB240 As Int32,
                        ByRef CdLoteArquivoCNAB240 As Int32,
                        ByRef CdPagamento As Int32,
                        ByRef CdPessoaUsuaria As Int32,
                        ByRef NoRegistroLoteArquivoCNAB240 As Int32) Implements IPagamentoPorCNAB240DAL._excluir
        Dim Cmd As DbCommand
        ' The parameters are declared by _consultarComandoExcluir, and their values are set in the
        ' block below.
        Cmd = _consultarComandoExcluir(BDados.Conexao,
                                       CdArquivoCNAB240,
                                       CdLoteArquivoCNAB240,
                                       CdPagamento,
                                       CdPessoaUsuaria,
                                       NoRegistroLoteArquivoCNAB240)
        With Cmd
            ' Every parameter is assigned with no zero check, so all five placeholders in the
            ' delete text always receive an integer.
            .Parameters("@Cd_ArquivoCNAB240").Value = CdArquivoCNAB240
            .Parameters("@Cd_LoteArquivoCNAB240").Value = CdLoteArquivoCNAB240
            .Parameters("@Cd_Pagamento").Value = CdPagamento
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@No_RegistroLoteArquivoCNAB240").Value = NoRegistroLoteArquivoCNAB240
        End With
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Checks for a matching row with the scalar query from _existeSQLSelect. Parameters follow the
    ''' same rule as Reader_consultar, so only non-zero keys are bound.
    ''' </summary>
    Private Function Existe(ByRef BDados As BancoDeDados,
                            ByRef CdArquivoCNAB240 As Int32,
                            ByRef CdLoteArquivoCNAB240 As Int32,
                            ByRef CdPagamento As Int32,
                            ByRef CdPessoaUsuaria As Int32,
                            ByRef NoRegistroLoteArquivoCNAB240 As Int32) As Boolean Implements IPagamentoPorCNAB240DAL._existe
        ' This is a String, so the scalar result is turned into text before the comparison below.
        Dim CdRegistroRetornado As String
        Dim SQL As String = PagamentoPorCNAB240DALSQL._existeSQLSelect(CdArquivoCNAB240,
                                                                        CdLoteArquivoCNAB240,
                                                                        CdPagamento,
                                                                        CdPessoaUsuaria,
                                                                        NoRegistroLoteArquivoCNAB240)
        Dim Cmd As New Data.SqlClient.SqlCommand(SQL, BDados.Conexao)
        If CdArquivoCNAB240 <> Nothing Then
            With Cmd
                .Parameters.Add("@CdArquivoCNAB240", SqlDbType.Int)
                .Parameters("@CdArquivoCNAB240").Value = CdArquivoCNAB240
            End With
        End If
        If CdLoteArquivoCNAB240 <> Nothing Then
            With Cmd
                .Parameters.Add("@CdLoteArquivoCNAB240", SqlDbType.Int)
                .Parameters("@CdLoteArquivoCNAB240").Value = CdLoteArquivoCNAB240
            End With
        End If
        If CdPagamento <> Nothing Then
            With Cmd
                .Parameters.Add("@CdPagamento", SqlDbType.Int)
                .Parameters("@CdPagamento").Value = CdPagamento
            End With
        End If
        If CdPessoaUsuaria <> Nothing Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoRegistroLoteArquivoCNAB240 <> Nothing Then
            With Cmd
                .Parameters.Add("@NoRegistroLoteArquivoCNAB240", SqlDbType.Int)
                .Parameters("@NoRegistroLoteArquivoCNAB240").Value = NoRegistroLoteArquivoCNAB240
            End With
        End If

        Try
            CdRegistroRetornado = Cmd.ExecuteScalar
            ' When the query returns no row, ExecuteScalar yields Nothing, which VB treats as
            ' equal to String.Empty, so the result is False. A first column holding an empty
            ' string also gives False. Any other value, including "0", gives True.
            If CdRegistroRetornado <> String.Empty Then
                Return True
            End If
            Return False
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns the single value from the _consultarSQLSelectIdentificador query, converted
    ''' implicitly to Int32. No parameters are bound, so that SQL text must not need any.
    ''' </summary>
    Private Function ConsultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements IPagamentoPorCNAB240DAL._consultarIdentificador
        Dim SQL As String
        Dim Cmd As SqlClient.SqlCommand

        SQL = PagamentoPorCNAB240DALSQL._consultarSQLSelectIdentificador()
        Cmd = New SqlClient.SqlCommand(SQL, BDados.Conexao)
        Try
            ' If the query returns no row, the Nothing result converts to 0.
            Return Cmd.ExecuteScalar()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns an open reader from _obterSQLSelect, binding parameters by the same
    ''' zero-means-omitted rule as Reader_consultar. All five keys are required arguments, so a
    ''' caller passes 0 to leave one out. As with the other readers, the caller must close it before
    ''' the connection is reused for another command.
    ''' </summary>
    Private Function Obter(ByRef BDados As BancoDeDados,
                           ByRef CdArquivoCNAB240 As Int32,
                           ByRef CdLoteArquivoCNAB240 As Int32,
                           ByRef CdPagamento As Int32,
                           ByRef CdPessoaUsuaria As Int32,
                           ByRef NoRegistroLoteArquivoCNAB240 As Int32) As DbDataReader Implements IPagamentoPorCNAB240DAL._obter
        Dim SQL As String = PagamentoPorCNAB240DALSQL._obterSQLSelect(CdArquivoCNAB240,
                                                                       CdLoteArquivoCNAB240,
                                                                       CdPagamento,
                                                                       CdPessoaUsuaria,
                                                                       NoRegistroLoteArquivoCNAB240)
        Dim Cmd As New Data.SqlClient.SqlCommand(SQL, BDados.Conexao)
        If CdArquivoCNAB240 <> Nothing Then
            With Cmd
                .Parameters.Add("@CdArquivoCNAB240", SqlDbType.Int)
                .Parameters("@CdArquivoCNAB240").Value = CdArquivoCNAB240
            End With
        End If
        If CdLoteArquivoCNAB240 <> Nothing Then
            With Cmd
                .Parameters.Add("@CdLoteArquivoCNAB240", SqlDbType.Int)
                .Parameters("@CdLoteArquivoCNAB240").Value = CdLoteArquivoCNAB240
            End With
        End If
        If CdPagamento <> Nothing Then
            With Cmd
                .Parameters.Add("@CdPagamento", SqlDbType.Int)
                .Parameters("@CdPagamento").Value = CdPagamento
            End With
        End If
        If CdPessoaUsuaria <> Nothing Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoRegistroLoteArquivoCNAB240 <> Nothing Then
            With Cmd
                .Parameters.Add("@NoRegistroLoteArquivoCNAB240", SqlDbType.Int)
                .Parameters("@NoRegistroLoteArquivoCNAB240").Value = NoRegistroLoteArquivoCNAB240
            End With
        End If

        Try
            Return Cmd.ExecuteReader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns the integer from _obterNoCheckSumSQLSelect for the non-zero keys, or 0 when the
    ''' query yields SQL NULL.
    ''' </summary>
    Private Function ObterNoCheckSum(ByRef BDados As BancoDeDados,
                                     ByRef CdArquivoCNAB240 As Int32,
                                     ByRef CdLoteArquivoCNAB240 As Int32,
                                     ByRef CdPagamento As Int32,
                                     ByRef CdPessoaUsuaria As Int32,
                                     ByRef NoRegistroLoteArquivoCNAB240 As Int32) As Int32 Implements IPagamentoPorCNAB240DAL._obterNoCheckSum
        Dim SQL As String = PagamentoPorCNAB240DALSQL._obterNoCheckSumSQLSelect(CdArquivoCNAB240,
                                                                                CdLoteArquivoCNAB240,
                                                                                CdPagamento,
                                                                                CdPessoaUsuaria,
                                                                                NoRegistroLoteArquivoCNAB240)

        Dim Cmd As New Data.SqlClient.SqlCommand(SQL, BDados.Conexao)
        If CdArquivoCNAB240 <> Nothing Then
            With Cmd
                .Parameters.Add("@CdArquivoCNAB240", SqlDbType.Int)
                .Parameters("@CdArquivoCNAB240").Value = CdArquivoCNAB240
            End With
        End If
        If CdLoteArquivoCNAB240 <> Nothing Then
            With Cmd
                .Parameters.Add("@CdLoteArquivoCNAB240", SqlDbType.Int)
                .Parameters("@CdLoteArquivoCNAB240").Value = CdLoteArquivoCNAB240
            End With
        End If
        If CdPagamento <> Nothing Then
            With Cmd
                .Parameters.Add("@CdPagamento", SqlDbType.Int)
                .Parameters("@CdPagamento").Value = CdPagamento
            End With
        End If
        If CdPessoaUsuaria <> Nothing Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoRegistroLoteArquivoCNAB240 <> Nothing Then
            With Cmd
                .Parameters.Add("@NoRegistroLoteArquivoCNAB240", SqlDbType.Int)
                .Parameters("@NoRegistroLoteArquivoCNAB240").Value = NoRegistroLoteArquivoCNAB240
            End With
        End If

        Try
            ' The scalar query runs twice: once to test for DBNull and once more for the value
            ' that is returned. With no rows, the first call yields Nothing, which is not DBNull,
            ' so the second call also returns Nothing, and that converts to 0.
            If IsDBNull(Cmd.ExecuteScalar) Then
                Return 0
            Else
                Return Cmd.ExecuteScalar()
            End If
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Builds the insert command over _consultarSQLInsert with all five Int parameters declared but
    ''' without values. The size argument 10 has no effect on an Int parameter. The last argument
    ''' names the source column that a data adapter would map to the parameter.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String
        Dim Cmd As SqlClient.SqlCommand
        SQL = PagamentoPorCNAB240DALSQL._consultarSQLInsert()
        ' Passing a DbConnection where SqlCommand expects a SqlConnection depends on an implicit
        ' cast, which fails at runtime for a connection from another provider.
        Cmd = New SqlClient.SqlCommand(SQL, conexao)
        With Cmd
            .Parameters.Add("@Cd_ArquivoCNAB240", SqlDbType.Int, 10, "Cd_ArquivoCNAB240")
            .Parameters.Add("@Cd_LoteArquivoCNAB240", SqlDbType.Int, 10, "Cd_LoteArquivoCNAB240")
            .Parameters.Add("@Cd_Pagamento", SqlDbType.Int, 10, "Cd_Pagamento")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@No_RegistroLoteArquivoCNAB240", SqlDbType.Int, 10, "No_RegistroLoteArquivoCNAB240")
        End With
        Return Cmd
    End Function
    ''' <summary>
    ''' Declares the same parameter set as the insert builder, over _consultarSQLUpdate. Alterar
    ''' relies on the two builders sharing these names, because it sets values with the same code
    ''' shape as Incluir.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String
        Dim Cmd As SqlClient.SqlCommand
        SQL = PagamentoPorCNAB240DALSQL._consultarSQLUpdate()
        Cmd = New SqlClient.SqlCommand(SQL, conexao)
        With Cmd
            .Parameters.Add("@Cd_ArquivoCNAB240", SqlDbType.Int, 10, "Cd_ArquivoCNAB240")
            .Parameters.Add("@Cd_LoteArquivoCNAB240", SqlDbType.Int, 10, "Cd_LoteArquivoCNAB240")
            .Parameters.Add("@Cd_Pagamento", SqlDbType.Int, 10, "Cd_Pagamento")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@No_RegistroLoteArquivoCNAB240", SqlDbType.Int, 10, "No_RegistroLoteArquivoCNAB240")
        End With
        Return Cmd
    End Function
    ''' <summary>
    ''' Builds the delete command over _consultarSQLDelete with the same five parameter names.
    ''' Excluir assigns the values after this method returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection,
                                              ByRef CdArquivoCNAB240 As Int32,
                                              ByRef CdLoteArquivoCNAB240 As Int32,
                                              ByRef CdPagamento As Int32,
                                              ByRef CdPessoaUsuaria As Int32,
                                              ByRef NoRegistroLoteArquivoCNAB240 As Int32) As DbCommand
        Dim SQL As String
        Dim Cmd As SqlClient.SqlCommand
        SQL = PagamentoPorCNAB240DALSQL._consultarSQLDelete()
        Cmd = New SqlClient.SqlCommand(SQL, conexao)
        With Cmd
            .Parameters.Add("@Cd_ArquivoCNAB240", SqlDbType.Int, 10, "Cd_ArquivoCNAB240")
            .Parameters.Add("@Cd_LoteArquivoCNAB240", SqlDbType.Int, 10, "Cd_LoteArquivoCNAB240")
            .Parameters.Add("@Cd_Pagamento", SqlDbType.Int, 10, "Cd_Pagamento")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@No_RegistroLoteArquivoCNAB240", SqlDbType.Int, 10, "No_RegistroLoteArquivoCNAB240")
        End With
        Return Cmd
    End Function
End Class
