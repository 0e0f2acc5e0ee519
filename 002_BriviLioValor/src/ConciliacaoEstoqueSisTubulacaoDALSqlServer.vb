' Reads and writes stock reconciliation rows in SQL Server, each identified by the triple
' CdPessoaUsuaria, CdSisTubulacao and DtConciliacao. Every method takes its SQL text from
' ConciliacaoEstoqueSisTubulacaoDALSQL, builds a SqlCommand on BDados.Conexao, binds parameters
' and runs it. Query methods bind only the key values that differ from their defaults. Write
' methods get a command from a builder in the Comandos region, with its parameters already
' declared, then fill in the values and turn default values into DBNull. Any SqlException is
' rethrown as ExecuteSqlException, with text built from the command and the error.
Imports System.Transactions
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' The interface is implemented through Private members, so callers reach these methods only
''' through IConciliacaoEstoqueSisTubulacaoDAL. The class holds no fields; all connection state
''' comes from the BancoDeDados passed to each call.
''' </summary>
Public Class ConciliacaoEstoqueSisTubulacaoDALSqlServer
    Implements IConciliacaoEstoqueSisTubulacaoDAL


#Region "Consulta Especializada"

    Private Function _consultar(ByRef BDados As BancoDeDados,
                               Optional ByVal CdPessoaUsuaria As Integer = 0,
                               Optional ByVal CdSisTubulacao As Byte = 0,
                               Optional ByVal DtConciliacao As Date = Nothing) As Common.DbDataReader Implements IConciliacaoEstoqueSisTubulacaoDAL._consultar

        'Definindo a consulta que será executada
        Dim SQLSelect As String = ConciliacaoEstoqueSisTubulacaoDALSQL._consultarSQLSelect(CdPessoaUsuaria,
                                                                                                 CdSisTubulacao,
                                                                                                 DtConciliacao)
        ' Instanciando o comando e definindo seus valores padrões
        Dim comando As New SqlClient.SqlCommand(SQLSelect, BDados.Conexao)

        'Parametros
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdSisTubulacao <> 0 Then
            With comando
                ' CdSisTubulacao is a Byte but is sent as SQL Int, so its value arrives widened.
                .Parameters.Add("@CdSisTubulacao", SqlDbType.Int)
                .Parameters("@CdSisTubulacao").Value = CdSisTubulacao
            End With
        End If

        If DtConciliacao <> Nothing Then
            With comando
                .Parameters.Add("@DtConciliacao", SqlDbType.DateTime)
                .Parameters("@DtConciliacao").Value = DtConciliacao
            End With
        End If

        ' ExecuteReader sits inside the Try so that a failure is reported as ExecuteSqlException.
        ' Its text comes from ParaString.MergeSqlEParametro, and the original SqlException is kept
        ' as the inner exception.
        Try
            Dim drResultado As SqlDataReader
            drResultado = comando.ExecuteReader()
            Return drResultado

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Uses the same filter and binding rules as _consultar, but all three keys are required
    ''' arguments and the text comes from _obterSQLSelect. A 0 code or a Nothing date still drops
    ''' that parameter instead of sending 0. The returned reader is likewise left open for the
    ''' caller.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados,
                           ByRef CdPessoaUsuaria As Integer,
                           ByRef CdSisTubulacao As Byte,
                           ByRef DtConciliacao As Date) As Common.DbDataReader Implements IConciliacaoEstoqueSisTubulacaoDAL._obter


        'Definindo a consulta que será executada
        Dim SQLSelect As String = ConciliacaoEstoqueSisTubulacaoDALSQL._obterSQLSelect(CdPessoaUsuaria,
                                                                                             CdSisTubulacao,
                                                                                             DtConciliacao)
        ' Instanciando o comando e definindo seus valores padrões
        Dim comando As New SqlClient.SqlCommand(SQLSelect, BDados.Conexao)

        'Parametros
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdSisTubulacao <> 0 Then
            With comando
                .Parameters.Add("@CdSisTubulacao", SqlDbType.Int)
                .Parameters("@CdSisTubulacao").Value = CdSisTubulacao
            End With
        End If

        If DtConciliacao <> Nothing Then
            With comando
                .Parameters.Add("@DtConciliacao", SqlDbType.DateTime)
                .Parameters("@DtConciliacao").Value = DtConciliacao
            End With
        End If

        Try
            Dim drResultado As SqlDataReader
            drResultado = comando.ExecuteReader()
            Return drResultado

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Funções Básicas"

    ''' <summary>
    ''' Inserts one row from the business object. The command comes from _consultarComandoIncluir
    ''' with six parameters declared and no values, and each value is set here by name. A parameter
    ''' renamed in the builder must therefore be renamed here too.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ConciliacaoEstoqueSisTubulacaoBO As ConciliacaoEstoqueSisTubulacaoBO) Implements IConciliacaoEstoqueSisTubulacaoDAL._incluir

        ' Instanciando o comando e definindo seus valores padrões
        Dim comando As Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        ' Atribuindo os valores do parâmetros do comando
        With ConciliacaoEstoqueSisTubulacaoBO
            ' Codes and the date are compared with Nothing, which means 0 for numbers and
            ' Date.MinValue for Date; such values are stored as SQL NULL. For example,
            ' CdFuncionarioFez = 0 inserts NULL into Cd_FuncionarioFez, while 7 inserts 7.
            If .CdFuncionarioFez <> Nothing Then
                comando.Parameters("@Cd_FuncionarioFez").Value = .CdFuncionarioFez
            Else
                comando.Parameters("@Cd_FuncionarioFez").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> Nothing Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdSisTubulacao <> Nothing Then
                comando.Parameters("@Cd_SisTubulacao").Value = .CdSisTubulacao
            Else
                comando.Parameters("@Cd_SisTubulacao").Value = Convert.DBNull
            End If
            If .DtConciliacao <> Nothing Then
                comando.Parameters("@Dt_Conciliacao").Value = .DtConciliacao
            Else
                comando.Parameters("@Dt_Conciliacao").Value = Convert.DBNull
            End If
            ' IcSincronizado and QtDiferenca are tested with IsDBNull instead, so a False or 0
            ' value is sent as that value, and only DBNull becomes NULL.
            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtDiferenca) Then
                comando.Parameters("@Qt_Diferenca").Value = .QtDiferenca
            Else
                comando.Parameters("@Qt_Diferenca").Value = Convert.DBNull
            End If
        End With

        Try
            comando.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex

        End Try
    End Sub

    ''' <summary>
    ''' Updates a row through the command built by _consultarComandoAtualizar, with the same NULL
    ''' mapping as _incluir. Codes of 0 and a Date.MinValue date become NULL, while IcSincronizado
    ''' and QtDiferenca become NULL only when they hold DBNull.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ConciliacaoEstoqueSisTubulacaoBO As ConciliacaoEstoqueSisTubulacaoBO) Implements IConciliacaoEstoqueSisTubulacaoDAL._alterar


        ' Instanciando o comando e definindo seus valores padrões
        Dim comando As Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        ' Atribuindo os valores do parâmetros do comando
        With ConciliacaoEstoqueSisTubulacaoBO
            If .CdFuncionarioFez <> Nothing Then
                comando.Parameters("@Cd_FuncionarioFez").Value = .CdFuncionarioFez
            Else
                comando.Parameters("@Cd_FuncionarioFez").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> Nothing Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdSisTubulacao <> Nothing Then
                comando.Parameters("@Cd_SisTubulacao").Value = .CdSisTubulacao
            Else
                comando.Parameters("@Cd_SisTubulacao").Value = Convert.DBNull
            End If
            If .DtConciliacao <> Nothing Then
                comando.Parameters("@Dt_Conciliacao").Value = .DtConciliacao
            Else
                comando.Parameters("@Dt_Conciliacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtDiferenca) Then
                comando.Parameters("@Qt_Diferenca").Value = .QtDiferenca
            Else
                comando.Parameters("@Qt_Diferenca").Value = Convert.DBNull
            End If
        End With

        ' The row count returned by ExecuteNonQuery is not checked, so the method returns normally
        ' whatever number of rows the UPDATE touched.
        Try
            comando.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex

        End Try
    End Sub

    ''' <summary>
    ''' Deletes by the key triple. Unlike the query methods, all three parameters are always bound
    ''' and the values go in as given, with no mapping to NULL, so a 0 code is sent as 0.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados,
                        ByRef CdPessoaUsuaria As Integer,
                        ByRef CdSisTubulacao As Byte,
                        ByRef DtConciliacao As Date) Implements IConciliacaoEstoqueSisTubulacaoDAL._excluir


        ' Instanciando o comando e definindo seus valores padrões
        Dim comando As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao,
                                                                            CdPessoaUsuaria,
                                                                            CdSisTubulacao,
                                                                            DtConciliacao)
        ' Atribuindo os valores do parâmetros do comando
        comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        comando.Parameters("@Cd_SisTubulacao").Value = CdSisTubulacao
        comando.Parameters("@Dt_Conciliacao").Value = DtConciliacao
        Try
            comando.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex

        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the SELECT from _existeSQLSelect returns anything. The keys are bound under
    ''' the same default-skipping rule as _consultar, under the names without underscores.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados,
                            ByRef CdPessoaUsuaria As Integer,
                            ByRef CdSisTubulacao As Byte,
                            ByRef DtConciliacao As Date) As Boolean Implements IConciliacaoEstoqueSisTubulacaoDAL._existe


        'Definindo a consulta que será executada
        Dim sqlSelect As String = ConciliacaoEstoqueSisTubulacaoDALSQL._existeSQLSelect(CdPessoaUsuaria,
                                                                                              CdSisTubulacao,
                                                                                              DtConciliacao)
        ' Instanciando o comando
        Dim comando As New SqlClient.SqlCommand(sqlSelect, BDados.Conexao)

        'Parametros
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdSisTubulacao <> 0 Then
            With comando
                .Parameters.Add("@CdSisTubulacao", SqlDbType.Int)
                .Parameters("@CdSisTubulacao").Value = CdSisTubulacao
            End With
        End If

        If DtConciliacao <> Nothing Then
            With comando
                .Parameters.Add("@DtConciliacao", SqlDbType.DateTime)
                .Parameters("@DtConciliacao").Value = DtConciliacao
            End With
        End If

        Try
            Dim Resultado As String
            Resultado = comando.ExecuteScalar()
            ' ExecuteScalar gives the first column of the first row, which is assigned to a String
            ' by implicit conversion. When no row comes back the scalar is Nothing, which VB
            ' string comparison treats as equal to String.Empty, so the method returns False.
            If Resultado <> String.Empty Then Return True
            Return False

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the single value produced by _consultarSQLSelectIdentificador, converted to Integer
    ''' implicitly. There are no parameters and no DBNull check, so a NULL result fails the
    ''' conversion.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IConciliacaoEstoqueSisTubulacaoDAL._consultarIdentificador


        'Definindo a consulta que será executada
        Dim sqlSelect As String = ConciliacaoEstoqueSisTubulacaoDALSQL._consultarSQLSelectIdentificador()
        ' Instanciando o comando
        Dim comando As New SqlClient.SqlCommand(sqlSelect, BDados.Conexao)

        Try
            Return comando.ExecuteScalar()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the value of the _obterNoCheckSumSQLSelect query for the key triple, with the keys
    ''' bound under the same default-skipping rule as _consultar.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                        ByRef CdPessoaUsuaria As Integer,
                        ByRef CdSisTubulacao As Byte,
                        ByRef DtConciliacao As Date) As Integer Implements IConciliacaoEstoqueSisTubulacaoDAL._obterNoCheckSum


        'Definindo a consulta que será executada
        Dim sqlSelect As String = ConciliacaoEstoqueSisTubulacaoDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria,
                                                                                            CdSisTubulacao,
                                                                                            DtConciliacao)
        ' Instanciando o comando e definindo seus valores padrões
        Dim comando As New SqlClient.SqlCommand(sqlSelect, BDados.Conexao)

        'Parametros
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdSisTubulacao <> 0 Then
            With comando
                .Parameters.Add("@CdSisTubulacao", SqlDbType.Int)
                .Parameters("@CdSisTubulacao").Value = CdSisTubulacao
            End With
        End If

        If DtConciliacao <> Nothing Then
            With comando
                .Parameters.Add("@DtConciliacao", SqlDbType.DateTime)
                .Parameters("@DtConciliacao").Value = DtConciliacao
            End With
        End If

        Try
            ' A NULL result maps to 0. The scalar is read once for that test, and the query runs
            ' again for the returned value, which is converted to Integer.
            If IsDBNull(comando.ExecuteScalar()) Then Return 0
            Return comando.ExecuteScalar()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Runs the per-record checksum update for one row. Only the three key fields of the business
    ''' object are bound, and as in _incluir, codes of 0 and a Date.MinValue date are sent as NULL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                               ByRef ConciliacaoEstoqueSisTubulacaoBO As ConciliacaoEstoqueSisTubulacaoBO) Implements IConciliacaoEstoqueSisTubulacaoDAL._atualizarCheckSumDeRegistroPAF

        ' Instanciando o comando e definindo seus valores padrões
        Dim comando As Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        ' Atribuindo os valores do parâmetros do comando
        With ConciliacaoEstoqueSisTubulacaoBO
            If .CdPessoaUsuaria <> Nothing Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdSisTubulacao <> Nothing Then
                comando.Parameters("@Cd_SisTubulacao").Value = .CdSisTubulacao
            Else
                comando.Parameters("@Cd_SisTubulacao").Value = Convert.DBNull
            End If
            If .DtConciliacao <> Nothing Then
                comando.Parameters("@Dt_Conciliacao").Value = .DtConciliacao
            Else
                comando.Parameters("@Dt_Conciliacao").Value = Convert.DBNull
            End If
        End With

        Try
            comando.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex

        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-wide checksum update, whose command carries no parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IConciliacaoEstoqueSisTubulacaoDAL._atualizarCheckSumDeTabelaPAF

        ' Instanciando o comando e definindo seus valores padrões
        Dim comando As Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex

        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the scalar from _selectValidarCheckSumDeTabelaPAFSQL equals 0, and
    ''' False for any other number.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IConciliacaoEstoqueSisTubulacaoDAL._validarCheckSumDeTabelaPAF

        'Definindo a consulta que será executada
        Dim sqlSelect As String = ConciliacaoEstoqueSisTubulacaoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        ' Instanciando o comando
        Dim comando As New SqlClient.SqlCommand(sqlSelect, BDados.Conexao)
        Dim bRetorno As Boolean = False

        Try
            ' The Object from ExecuteScalar is compared with 0 through late binding, so any
            ' numeric result type works; for example, 0 gives True and 3 gives False.
            If comando.ExecuteScalar() = 0 Then bRetorno = True
            Return bRetorno

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                                  ByRef ConciliacaoEstoqueSisTubulacaoBO As ConciliacaoEstoqueSisTubulacaoBO) As Boolean Implements IConciliacaoEstoqueSisTubulacaoDAL._validarCheckSumDeRegistroPAF

        'Definindo a consulta que será executada
        Dim sqlSelect As String = ConciliacaoEstoqueSisTubulacaoDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        'Instanciando o comando
        Dim comando As New SqlClient.SqlCommand(sqlSelect, BDados.Conexao)
        ' bRetorno starts as False, so any result other than 0 returns False.
        Dim bRetorno As Boolean
        'Parâmetros
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_SisTubulacao", SqlDbType.Int, 10, "Cd_SisTubulacao")
        comando.Parameters.Add("@Dt_Conciliacao", SqlDbType.DateTime, 10, "Dt_Conciliacao")

        With ConciliacaoEstoqueSisTubulacaoBO
            If .CdPessoaUsuaria <> Nothing Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdSisTubulacao <> Nothing Then
                comando.Parameters("@Cd_SisTubulacao").Value = .CdSisTubulacao
            Else
                comando.Parameters("@Cd_SisTubulacao").Value = Convert.DBNull
            End If
            If .DtConciliacao <> Nothing Then
                comando.Parameters("@Dt_Conciliacao").Value = .DtConciliacao
            Else
                comando.Parameters("@Dt_Conciliacao").Value = Convert.DBNull
            End If
        End With

        Try
            If comando.ExecuteScalar() = 0 Then bRetorno = True
            Return bRetorno

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Comandos"

    ''' <summary>
    ''' Builds the INSERT command without values. The six parameters are declared with type, size
    ''' and source column, and _incluir fills each Value before running it. These names must match
    ''' both the placeholders in _consultarSQLInsert and the names used in _incluir.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand

        'Definindo a inclusão que será executada
        Dim SQLInsert As String = ConciliacaoEstoqueSisTubulacaoDALSQL._consultarSQLInsert()

        ' Instanciando o comando e definindo seus valores padrões
        Dim comando As New SqlClient.SqlCommand(SQLInsert, conexao)

        'definindo os parâmetros do comando
        comando.Parameters.Add("@Cd_FuncionarioFez", SqlDbType.Int, 10, "Cd_FuncionarioFez")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_SisTubulacao", SqlDbType.Int, 10, "Cd_SisTubulacao")
        comando.Parameters.Add("@Dt_Conciliacao", SqlDbType.DateTime, 10, "Dt_Conciliacao")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@Qt_Diferenca", SqlDbType.Float, 15, "Qt_Diferenca")

        Return comando
    End Function

    ''' <summary>
    ''' Builds the UPDATE command with the same six parameters as the insert command, and _alterar
    ''' assigns their values.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand

        'Definindo a alteração que será executada
        Dim SQLUpdate As String = ConciliacaoEstoqueSisTubulacaoDALSQL._consultarSQLUpdate()

        ' Instanciando o comando e definindo seus valores padrões
        Dim comando As New SqlClient.SqlCommand(SQLUpdate, conexao)

        'definindo os parâmetros do comando
        comando.Parameters.Add("@Cd_FuncionarioFez", SqlDbType.Int, 10, "Cd_FuncionarioFez")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_SisTubulacao", SqlDbType.Int, 10, "Cd_SisTubulacao")
        comando.Parameters.Add("@Dt_Conciliacao", SqlDbType.DateTime, 10, "Dt_Conciliacao")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@Qt_Diferenca", SqlDbType.Float, 15, "Qt_Diferenca")

        Return comando
    End Function

    ''' <summary>
    ''' Builds the DELETE command with only the three key parameters. Their values are set by
    ''' _excluir after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection,
                                            ByRef CdPessoaUsuaria As Integer,
                                            ByRef CdSisTubulacao As Byte,
                                            ByRef DtConciliacao As Date) As Common.DbCommand

        'Definindo a consulta que será executada
        Dim SQLDelete As String = ConciliacaoEstoqueSisTubulacaoDALSQL._consultarSQLDelete()

        ' Instanciando o comando e definindo seus valores padrões
        Dim comando As New SqlClient.SqlCommand(SQLDelete, conexao)

        'Definindo os parâmetros
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_SisTubulacao", SqlDbType.Int, 10, "Cd_SisTubulacao")
        comando.Parameters.Add("@Dt_Conciliacao", SqlDbType.DateTime, 10, "Dt_Conciliacao")
        Return comando
    End Function

    ''' <summary>
    ''' Builds the per-record checksum update command with the key parameters that
    ''' _atualizarCheckSumDeRegistroPAF fills. Its text comes from
    ''' _selectUpDateCheckSumDeRegistroPAFSQL, even though the variable is named SQLSelect.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand

        'Definindo a consulta que será executada
        Dim SQLSelect As String = ConciliacaoEstoqueSisTubulacaoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        ' Instanciando o comando e definindo seus valores padrões
        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(SQLSelect, conexao)

        'Definindo os parâmetros

        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_SisTubulacao", SqlDbType.Int, 10, "Cd_SisTubulacao")
        comando.Parameters.Add("@Dt_Conciliacao", SqlDbType.DateTime, 10, "Dt_Conciliacao")
        Return comando
    End Function

    ''' <summary>
    ''' Builds the table-wide checksum update command from _selectUpDateCheckSumDeTabelaPAFSQL with
    ''' no parameters; _atualizarCheckSumDeTabelaPAF runs it.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand

        'Definindo a consulta que será executada
        Dim SQLSelect As String = ConciliacaoEstoqueSisTubulacaoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        ' Instanciando o comando e definindo seus valores padrões
        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(SQLSelect, conexao)

        Return comando
    End Function


#End Region

End Class
