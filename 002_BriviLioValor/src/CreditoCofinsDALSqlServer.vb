' Reads and writes CreditoCofins rows in SQL Server, keyed by five integers: CdPessoaUsuaria,
' NoAnoApuracao, NoAnoCredito, NoMesApuracao and NoMesCredito. Each interface method takes SQL
' text from CreditoCofinsDALSQL and binds it to the connection held by the BancoDeDados it
' receives. It then fills typed parameters from its arguments or from a CreditoCofinsBO, and runs
' the command as a reader, a scalar or a non-query. An Int32 equal to 0 is treated as absent
' throughout, because VB compares an Int32 with Nothing as if with 0. Every SqlException is
' rewrapped as an ExecuteSqlException that carries the SQL merged with its parameters.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

''' <summary>
''' The members are private and reached only through their Implements clauses on ICreditoCofinsDAL.
''' The class keeps no fields of its own, so all state lives in the BancoDeDados connection and the
''' CreditoCofinsBO objects passed in.
''' </summary>
Public Class CreditoCofinsDALSqlServer
    Implements ICreditoCofinsDAL


    ''' <summary>
    ''' Returns an open DbDataReader for the text from _consultarSQLSelect. The optional arguments
    ''' default to Nothing, which for Int32 is 0. So an omitted argument and an explicit 0 both
    ''' leave that parameter off the command.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdPessoaUsuaria As Int32 = Nothing, Optional NoAnoApuracao As Int32 = Nothing, Optional NoAnoCredito As Int32 = Nothing, Optional NoMesApuracao As Int32 = Nothing, Optional NoMesCredito As Int32 = Nothing) As DbDataReader Implements ICreditoCofinsDAL._consultar

        ' The same five values go to the SQL builder, and the parameters below are declared only
        ' for non-zero values. The text it returns must therefore reference exactly those names,
        ' written without underscores, unlike the insert and update commands. Otherwise SQL Server
        ' rejects the batch and the failure surfaces as an ExecuteSqlException.
        Dim SQL = CreditoCofinsDALSQL._consultarSQLSelect(CdPessoaUsuaria, NoAnoApuracao, NoAnoCredito, NoMesApuracao, NoMesCredito)

        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        ' Example: with CdPessoaUsuaria = 7 and NoAnoApuracao = 0, this block adds
        ' @CdPessoaUsuaria with value 7, and the year check below adds nothing.
        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoAnoApuracao <> Nothing Then
            With Comando
                .Parameters.Add("@NoAnoApuracao", SqlDbType.Int)
                .Parameters.Item("@NoAnoApuracao").Value = NoAnoApuracao
            End With
        End If

        If NoAnoCredito <> Nothing Then
            With Comando
                .Parameters.Add("@NoAnoCredito", SqlDbType.Int)
                .Parameters.Item("@NoAnoCredito").Value = NoAnoCredito
            End With
        End If

        If NoMesApuracao <> Nothing Then
            With Comando
                .Parameters.Add("@NoMesApuracao", SqlDbType.Int)
                .Parameters.Item("@NoMesApuracao").Value = NoMesApuracao
            End With
        End If

        If NoMesCredito <> Nothing Then
            With Comando
                .Parameters.Add("@NoMesCredito", SqlDbType.Int)
                .Parameters.Item("@NoMesCredito").Value = NoMesCredito
            End With
        End If


        ' ExecuteReader needs BDados.Conexao to be open already, because nothing in this class
        ' opens or closes it. The caller owns the returned reader and must close it before reusing
        ' the connection, unless the connection allows multiple active result sets.
        Try
            Return Comando.ExecuteReader
        Catch ex As SqlException
            ' MergeSqlEParametro builds the message from the command and the exception. The
            ' original SqlException stays as the inner exception, so callers can still read its
            ' error number.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)

        Catch ex As Exception
            ' Exceptions other than SqlException, such as an InvalidOperationException from a
            ' closed connection, go up without being wrapped.
            Throw ex 'Lança a exceção para a camada superior.
        End Try


    End Function

    ''' <summary>
    ''' Uses the same binding as _consultar but takes all five key parts, ByRef, and the text from
    ''' _obterSQLSelect. The ByRef arguments are only read here, and a key part of 0 still leaves
    ''' its parameter unbound.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NoAnoApuracao As Int32, ByRef NoAnoCredito As Int32, ByRef NoMesApuracao As Int32, ByRef NoMesCredito As Int32) As DbDataReader Implements ICreditoCofinsDAL._obter

        Dim SQL = CreditoCofinsDALSQL._obterSQLSelect(CdPessoaUsuaria, NoAnoApuracao, NoAnoCredito, NoMesApuracao, NoMesCredito)

        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoAnoApuracao <> Nothing Then
            With Comando
                .Parameters.Add("@NoAnoApuracao", SqlDbType.Int)
                .Parameters.Item("@NoAnoApuracao").Value = NoAnoApuracao
            End With
        End If

        If NoAnoCredito <> Nothing Then
            With Comando
                .Parameters.Add("@NoAnoCredito", SqlDbType.Int)
                .Parameters.Item("@NoAnoCredito").Value = NoAnoCredito
            End With
        End If

        If NoMesApuracao <> Nothing Then
            With Comando
                .Parameters.Add("@NoMesApuracao", SqlDbType.Int)
                .Parameters.Item("@NoMesApuracao").Value = NoMesApuracao
            End With
        End If

        If NoMesCredito <> Nothing Then
            With Comando
                .Parameters.Add("@NoMesCredito", SqlDbType.Int)
                .Parameters.Item("@NoMesCredito").Value = NoMesCredito
            End With
        End If


        ' The returned reader keeps the connection busy until the caller closes it.
        Try
            Return Comando.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)

        Catch ex As Exception
            Throw ex 'Lança a exceção para a camada superior.
        End Try

    End Function

    ''' <summary>
    ''' Inserts one row from CreditoCofinsBO. It takes the twelve-parameter command from
    ''' _consultarComandoIncluir, fills each parameter value from the matching BO property, then
    ''' executes the command.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef CreditoCofinsBO As CreditoCofinsBO) Implements ICreditoCofinsDAL._incluir

        With BDados
            ' The command already declares every parameter, so each Item lookup below must match a
            ' name from _consultarComandoIncluir exactly. The parameter collection throws
            ' IndexOutOfRangeException for an unknown name.
            Dim Comando As DbCommand = _consultarComandoIncluir(.Conexao)


            With CreditoCofinsBO


                ' Key parts use the Nothing test, so a key of 0 is written as NULL rather than 0.
                ' For example, NoMesCredito = 0 stores NULL in the No_MesCredito column.
                If .CdPessoaUsuaria <> Nothing Then
                    Comando.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    Comando.Parameters.Item("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
                End If


                ' The flag and money properties use IsDBNull instead. Any value other than DBNull,
                ' including False or 0, is written as given.
                If Not IsDBNull(.IcSincronizado) Then
                    Comando.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    Comando.Parameters.Item("@Ic_Sincronizado").Value = System.Convert.DBNull
                End If


                If .NoAnoApuracao <> Nothing Then
                    Comando.Parameters.Item("@No_AnoApuracao").Value = .NoAnoApuracao
                Else
                    Comando.Parameters.Item("@No_AnoApuracao").Value = System.Convert.DBNull
                End If


                If .NoAnoCredito <> Nothing Then
                    Comando.Parameters.Item("@No_AnoCredito").Value = .NoAnoCredito
                Else
                    Comando.Parameters.Item("@No_AnoCredito").Value = System.Convert.DBNull
                End If


                If .NoMesApuracao <> Nothing Then
                    Comando.Parameters.Item("@No_MesApuracao").Value = .NoMesApuracao
                Else
                    Comando.Parameters.Item("@No_MesApuracao").Value = System.Convert.DBNull
                End If


                If .NoMesCredito <> Nothing Then
                    Comando.Parameters.Item("@No_MesCredito").Value = .NoMesCredito
                Else
                    Comando.Parameters.Item("@No_MesCredito").Value = System.Convert.DBNull
                End If


                If Not IsDBNull(.VlCredito) Then
                    Comando.Parameters.Item("@Vl_Credito").Value = .VlCredito
                Else
                    Comando.Parameters.Item("@Vl_Credito").Value = System.Convert.DBNull
                End If


                If Not IsDBNull(.VlCreditoDisponivelParaUtilizacao) Then
                    Comando.Parameters.Item("@Vl_CreditoDisponivelParaUtilizacao").Value = .VlCreditoDisponivelParaUtilizacao
                Else
                    Comando.Parameters.Item("@Vl_CreditoDisponivelParaUtilizacao").Value = System.Convert.DBNull
                End If


                If Not IsDBNull(.VlCreditoExtemporaneo) Then
                    Comando.Parameters.Item("@Vl_CreditoExtemporaneo").Value = .VlCreditoExtemporaneo
                Else
                    Comando.Parameters.Item("@Vl_CreditoExtemporaneo").Value = System.Convert.DBNull
                End If


                If Not IsDBNull(.VlCreditoPeriodoFuturo) Then
                    Comando.Parameters.Item("@Vl_CreditoPeriodoFuturo").Value = .VlCreditoPeriodoFuturo
                Else
                    Comando.Parameters.Item("@Vl_CreditoPeriodoFuturo").Value = System.Convert.DBNull
                End If


                If Not IsDBNull(.VlCreditoUtilizadoEmPeriodosAnteriores) Then
                    Comando.Parameters.Item("@Vl_CreditoUtilizadoEmPeriodosAnteriores").Value = .VlCreditoUtilizadoEmPeriodosAnteriores
                Else
                    Comando.Parameters.Item("@Vl_CreditoUtilizadoEmPeriodosAnteriores").Value = System.Convert.DBNull
                End If


                If Not IsDBNull(.VlCreditoUtilizadoNessePeriodo) Then
                    Comando.Parameters.Item("@Vl_CreditoUtilizadoNessePeriodo").Value = .VlCreditoUtilizadoNessePeriodo
                Else
                    Comando.Parameters.Item("@Vl_CreditoUtilizadoNessePeriodo").Value = System.Convert.DBNull
                End If


            End With


            ' The affected-row count from ExecuteNonQuery is not read, so completion alone is
            ' taken as success.
            Try
                Comando.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)

            Catch ex As Exception
                Throw ex 'Lança a exceção para a camada superior.
            End Try

        End With

    End Sub


    ''' <summary>
    ''' Updates one row with the same twelve parameters and the same null rules as _incluir, using
    ''' the command from _consultarComandoAtualizar. Which row changes depends on how the text from
    ''' _consultarSQLUpdate uses the key parameters.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef CreditoCofinsBO As CreditoCofinsBO) Implements ICreditoCofinsDAL._alterar

        With BDados
            Dim Comando As DbCommand = _consultarComandoAtualizar(.Conexao)


            With CreditoCofinsBO


                ' As in _incluir, a key part of 0 is sent as NULL. Keep these blocks in step with
                ' the insert path so both write the same representation.
                If .CdPessoaUsuaria <> Nothing Then
                    Comando.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    Comando.Parameters.Item("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
                End If


                If Not IsDBNull(.IcSincronizado) Then
                    Comando.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    Comando.Parameters.Item("@Ic_Sincronizado").Value = System.Convert.DBNull
                End If


                If .NoAnoApuracao <> Nothing Then
                    Comando.Parameters.Item("@No_AnoApuracao").Value = .NoAnoApuracao
                Else
                    Comando.Parameters.Item("@No_AnoApuracao").Value = System.Convert.DBNull
                End If


                If .NoAnoCredito <> Nothing Then
                    Comando.Parameters.Item("@No_AnoCredito").Value = .NoAnoCredito
                Else
                    Comando.Parameters.Item("@No_AnoCredito").Value = System.Convert.DBNull
                End If


                If .NoMesApuracao <> Nothing Then
                    Comando.Parameters.Item("@No_MesApuracao").Value = .NoMesApuracao
                Else
                    Comando.Parameters.Item("@No_MesApuracao").Value = System.Convert.DBNull
                End If


                If .NoMesCredito <> Nothing Then
                    Comando.Parameters.Item("@No_MesCredito").Value = .NoMesCredito
                Else
                    Comando.Parameters.Item("@No_MesCredito").Value = System.Convert.DBNull
                End If


                If Not IsDBNull(.VlCredito) Then
                    Comando.Parameters.Item("@Vl_Credito").Value = .VlCredito
                Else
                    Comando.Parameters.Item("@Vl_Credito").Value = System.Convert.DBNull
                End If


                If Not IsDBNull(.VlCreditoDisponivelParaUtilizacao) Then
                    Comando.Parameters.Item("@Vl_CreditoDisponivelParaUtilizacao").Value = .VlCreditoDisponivelParaUtilizacao
                Else
                    Comando.Parameters.Item("@Vl_CreditoDisponivelParaUtilizacao").Value = System.Convert.DBNull
                End If


                If Not IsDBNull(.VlCreditoExtemporaneo) Then
                    Comando.Parameters.Item("@Vl_CreditoExtemporaneo").Value = .VlCreditoExtemporaneo
                Else
                    Comando.Parameters.Item("@Vl_CreditoExtemporaneo").Value = System.Convert.DBNull
                End If


                If Not IsDBNull(.VlCreditoPeriodoFuturo) Then
                    Comando.Parameters.Item("@Vl_CreditoPeriodoFuturo").Value = .VlCreditoPeriodoFuturo
                Else
                    Comando.Parameters.Item("@Vl_CreditoPeriodoFuturo").Value = System.Convert.DBNull
                End If


                If Not IsDBNull(.VlCreditoUtilizadoEmPeriodosAnteriores) Then
                    Comando.Parameters.Item("@Vl_CreditoUtilizadoEmPeriodosAnteriores").Value = .VlCreditoUtilizadoEmPeriodosAnteriores
                Else
                    Comando.Parameters.Item("@Vl_CreditoUtilizadoEmPeriodosAnteriores").Value = System.Convert.DBNull
                End If


                If Not IsDBNull(.VlCreditoUtilizadoNessePeriodo) Then
                    Comando.Parameters.Item("@Vl_CreditoUtilizadoNessePeriodo").Value = .VlCreditoUtilizadoNessePeriodo
                Else
                    Comando.Parameters.Item("@Vl_CreditoUtilizadoNessePeriodo").Value = System.Convert.DBNull
                End If


            End With


            Try
                ' The affected-row count is not read, so an update that matches no row returns
                ' normally.
                Comando.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)

            Catch ex As Exception
                Throw ex 'Lança a exceção para a camada superior.
            End Try

        End With

    End Sub


    ''' <summary>
    ''' Deletes by the five key parts passed in. Unlike insert and update, the values are bound as
    ''' given with no zero-to-NULL mapping, so a key part of 0 is sent as the integer 0.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NoAnoApuracao As Int32, ByRef NoAnoCredito As Int32, ByRef NoMesApuracao As Int32, ByRef NoMesCredito As Int32) Implements ICreditoCofinsDAL._excluir

        With BDados
            ' The returned command carries declared parameters with no values. The values are
            ' assigned in the lines that follow.
            Dim Comando As DbCommand = _consultarComandoExcluir(.Conexao, CdPessoaUsuaria, NoAnoApuracao, NoAnoCredito, NoMesApuracao, NoMesCredito)


            Comando.Parameters.Item("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            Comando.Parameters.Item("@No_AnoApuracao").Value = NoAnoApuracao
            Comando.Parameters.Item("@No_AnoCredito").Value = NoAnoCredito
            Comando.Parameters.Item("@No_MesApuracao").Value = NoMesApuracao
            Comando.Parameters.Item("@No_MesCredito").Value = NoMesCredito



            Try
                Comando.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)

            Catch ex As Exception
                Throw ex 'Lança a exceção para a camada superior.
            End Try

        End With

    End Sub

    ''' <summary>
    ''' Reports whether the query from _existeSQLSelect yields a non-empty first value for the given
    ''' key. Parameters follow the same zero-skipping rule as _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NoAnoApuracao As Int32, ByRef NoAnoCredito As Int32, ByRef NoMesApuracao As Int32, ByRef NoMesCredito As Int32) As Boolean Implements ICreditoCofinsDAL._existe

        Dim SQL = CreditoCofinsDALSQL._existeSQLSelect(CdPessoaUsuaria, NoAnoApuracao, NoAnoCredito, NoMesApuracao, NoMesCredito)

        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoAnoApuracao <> Nothing Then
            With Comando
                .Parameters.Add("@NoAnoApuracao", SqlDbType.Int)
                .Parameters.Item("@NoAnoApuracao").Value = NoAnoApuracao
            End With
        End If

        If NoAnoCredito <> Nothing Then
            With Comando
                .Parameters.Add("@NoAnoCredito", SqlDbType.Int)
                .Parameters.Item("@NoAnoCredito").Value = NoAnoCredito
            End With
        End If

        If NoMesApuracao <> Nothing Then
            With Comando
                .Parameters.Add("@NoMesApuracao", SqlDbType.Int)
                .Parameters.Item("@NoMesApuracao").Value = NoMesApuracao
            End With
        End If

        If NoMesCredito <> Nothing Then
            With Comando
                .Parameters.Add("@NoMesCredito", SqlDbType.Int)
                .Parameters.Item("@NoMesCredito").Value = NoMesCredito
            End With
        End If


        Dim CdRetorno As String

        Try
            ' The scalar is converted to String on assignment. When no row comes back,
            ' ExecuteScalar returns Nothing, and VB string comparison treats Nothing as equal to
            ' String.Empty, so the method returns False. Any non-empty text, such as "1", returns
            ' True.
            CdRetorno = Comando.ExecuteScalar
            If CdRetorno <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)

        Catch ex As Exception
            Throw ex 'Lança a exceção para a camada superior.
        End Try

    End Function

    ''' <summary>
    ''' Runs the parameterless identifier query on the caller's connection. The single scalar it
    ''' returns, typed Object, is converted to Int32 on return.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements ICreditoCofinsDAL._consultarIdentificador

        Dim SQL = CreditoCofinsDALSQL._consultarSQLSelectIdentificador

        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        Try
            Return Comando.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)

        Catch ex As Exception
            Throw ex 'Lança a exceção para a camada superior.
        End Try

    End Function

    ''' <summary>
    ''' Reads the stored checksum for one key, binding parameters with the zero-skipping rule of
    ''' _consultar, and returns 0 when the query yields DBNull.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NoAnoApuracao As Int32, ByRef NoAnoCredito As Int32, ByRef NoMesApuracao As Int32, ByRef NoMesCredito As Int32) As Int32 Implements ICreditoCofinsDAL._obterNoCheckSum

        Dim SQL = CreditoCofinsDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NoAnoApuracao, NoAnoCredito, NoMesApuracao, NoMesCredito)

        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoAnoApuracao <> Nothing Then
            With Comando
                .Parameters.Add("@NoAnoApuracao", SqlDbType.Int)
                .Parameters.Item("@NoAnoApuracao").Value = NoAnoApuracao
            End With
        End If

        If NoAnoCredito <> Nothing Then
            With Comando
                .Parameters.Add("@NoAnoCredito", SqlDbType.Int)
                .Parameters.Item("@NoAnoCredito").Value = NoAnoCredito
            End With
        End If

        If NoMesApuracao <> Nothing Then
            With Comando
                .Parameters.Add("@NoMesApuracao", SqlDbType.Int)
                .Parameters.Item("@NoMesApuracao").Value = NoMesApuracao
            End With
        End If

        If NoMesCredito <> Nothing Then
            With Comando
                .Parameters.Add("@NoMesCredito", SqlDbType.Int)
                .Parameters.Item("@NoMesCredito").Value = NoMesCredito
            End With
        End If


        Try
            ' This first execution only tests for DBNull. The value actually returned comes from a
            ' second execution of the same query and is converted to Int32.
            If IsDBNull(Comando.ExecuteScalar) Then
                Return 0
            End If

            Return Comando.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)

        Catch ex As Exception
            Throw ex 'Lança a exceção para a camada superior.
        End Try

    End Function

    ''' <summary>
    ''' Runs the row checksum update for the key taken from CreditoCofinsBO. Only the five key parts
    ''' are bound, so the new checksum itself is computed by the SQL text, not supplied by this
    ''' code.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CreditoCofinsBO As CreditoCofinsBO) Implements ICreditoCofinsDAL._atualizarCheckSumDeRegistroPAF

        With BDados
            Dim Comando As DbCommand = _obterComandoCheckSumDeRegistroPAF(.Conexao)


            With CreditoCofinsBO


                ' Zero key parts become NULL, matching how _incluir and _alterar store them, so
                ' the update addresses rows keyed the same way.
                If .CdPessoaUsuaria <> Nothing Then
                    Comando.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    Comando.Parameters.Item("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
                End If


                If .NoAnoApuracao <> Nothing Then
                    Comando.Parameters.Item("@No_AnoApuracao").Value = .NoAnoApuracao
                Else
                    Comando.Parameters.Item("@No_AnoApuracao").Value = System.Convert.DBNull
                End If


                If .NoAnoCredito <> Nothing Then
                    Comando.Parameters.Item("@No_AnoCredito").Value = .NoAnoCredito
                Else
                    Comando.Parameters.Item("@No_AnoCredito").Value = System.Convert.DBNull
                End If


                If .NoMesApuracao <> Nothing Then
                    Comando.Parameters.Item("@No_MesApuracao").Value = .NoMesApuracao
                Else
                    Comando.Parameters.Item("@No_MesApuracao").Value = System.Convert.DBNull
                End If


                If .NoMesCredito <> Nothing Then
                    Comando.Parameters.Item("@No_MesCredito").Value = .NoMesCredito
                Else
                    Comando.Parameters.Item("@No_MesCredito").Value = System.Convert.DBNull
                End If


            End With


            Try
                ' Completion is treated as success whether or not a row was updated, because the
                ' affected-row count is not read.
                Comando.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)

            Catch ex As Exception
                Throw ex 'Lança a exceção para a camada superior.
            End Try

        End With

    End Sub


    ''' <summary>
    ''' Runs the table-level checksum update. It has no parameters, so nothing from the caller
    ''' narrows what the SQL text updates.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ICreditoCofinsDAL._atualizarCheckSumDeTabelaPAF

        With BDados
            Dim Comando As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(.Conexao)

            Try
                Comando.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)

            Catch ex As Exception
                Throw ex 'Lança a exceção para a camada superior.
            End Try

        End With

    End Sub


    ''' <summary>
    ''' Returns True only when the validation query's scalar equals 0. Retorno starts False, so any
    ''' other result, such as 3, falls through to False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ICreditoCofinsDAL._validarCheckSumDeTabelaPAF

        Dim SQL = CreditoCofinsDALSQL._selectValidarCheckSumDeTabelaPAFSQL

        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Dim Retorno As Boolean = False

        Try
            ' ExecuteScalar returns Object, so VB late binding resolves this comparison with 0 at
            ' run time.
            If Comando.ExecuteScalar = 0 Then
                Retorno = True
            End If

            Return Retorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)

        Catch ex As Exception
            Throw ex 'Lança a exceção para a camada superior.
        End Try

    End Function

    ''' <summary>
    ''' Applies the same rule as the table check, where a zero result means valid, but scoped to the
    ''' key in CreditoCofinsBO.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CreditoCofinsBO As CreditoCofinsBO) As Boolean Implements ICreditoCofinsDAL._validarCheckSumDeRegistroPAF

        Dim SQL = CreditoCofinsDALSQL._selectValidarCheckSumDeRegistroPAFSQL

        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        ' The five key parameters are declared first with no values. A key part equal to 0 is
        ' skipped below and keeps no assigned Value, whereas the insert path sends NULL
        ' explicitly.
        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@No_AnoApuracao", SqlDbType.Int, 10, "No_AnoApuracao")
        Comando.Parameters.Add("@No_AnoCredito", SqlDbType.Int, 10, "No_AnoCredito")
        Comando.Parameters.Add("@No_MesApuracao", SqlDbType.Int, 10, "No_MesApuracao")
        Comando.Parameters.Add("@No_MesCredito", SqlDbType.Int, 10, "No_MesCredito")
        ' Retorno starts at the Boolean default, False, and becomes True only on a zero result.
        Dim Retorno As Boolean

        With CreditoCofinsBO


            If .CdPessoaUsuaria <> Nothing Then
                Comando.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            End If


            If .NoAnoApuracao <> Nothing Then
                Comando.Parameters.Item("@No_AnoApuracao").Value = .NoAnoApuracao
            End If


            If .NoAnoCredito <> Nothing Then
                Comando.Parameters.Item("@No_AnoCredito").Value = .NoAnoCredito
            End If


            If .NoMesApuracao <> Nothing Then
                Comando.Parameters.Item("@No_MesApuracao").Value = .NoMesApuracao
            End If


            If .NoMesCredito <> Nothing Then
                Comando.Parameters.Item("@No_MesCredito").Value = .NoMesCredito
            End If


        End With

        Try
            If Comando.ExecuteScalar = 0 Then
                Retorno = True
            End If

            Return Retorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)

        Catch ex As Exception
            Throw ex 'Lança a exceção para a camada superior.
        End Try

    End Function


    ''' <summary>
    ''' Builds the insert command with every column parameter declared by name, type, size and
    ''' source column, but with no values; _incluir fills the values afterwards. The source-column
    ''' argument only matters if the command is used with a data adapter.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        Dim SQL = CreditoCofinsDALSQL._consultarSQLInsert

        ' conexao is typed DbConnection but goes to the SqlCommand constructor, which takes a
        ' SqlConnection. With implicit conversion, any other provider's connection throws
        ' InvalidCastException here.
        Dim Comando As New SqlCommand(SQL, conexao)

        ' Names here carry underscores, such as @Cd_PessoaUsuaria, matching the column names. The
        ' select methods use names without them, such as @CdPessoaUsuaria, so each SQL text must
        ' use its own style.
        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Comando.Parameters.Add("@No_AnoApuracao", SqlDbType.Int, 10, "No_AnoApuracao")
        Comando.Parameters.Add("@No_AnoCredito", SqlDbType.Int, 10, "No_AnoCredito")
        Comando.Parameters.Add("@No_MesApuracao", SqlDbType.Int, 10, "No_MesApuracao")
        Comando.Parameters.Add("@No_MesCredito", SqlDbType.Int, 10, "No_MesCredito")
        Comando.Parameters.Add("@Vl_Credito", SqlDbType.Decimal, 15, "Vl_Credito")
        Comando.Parameters.Add("@Vl_CreditoDisponivelParaUtilizacao", SqlDbType.Decimal, 15, "Vl_CreditoDisponivelParaUtilizacao")
        Comando.Parameters.Add("@Vl_CreditoExtemporaneo", SqlDbType.Decimal, 15, "Vl_CreditoExtemporaneo")
        Comando.Parameters.Add("@Vl_CreditoPeriodoFuturo", SqlDbType.Decimal, 15, "Vl_CreditoPeriodoFuturo")
        Comando.Parameters.Add("@Vl_CreditoUtilizadoEmPeriodosAnteriores", SqlDbType.Decimal, 15, "Vl_CreditoUtilizadoEmPeriodosAnteriores")
        Comando.Parameters.Add("@Vl_CreditoUtilizadoNessePeriodo", SqlDbType.Decimal, 15, "Vl_CreditoUtilizadoNessePeriodo")

        Return Comando

    End Function


    ''' <summary>
    ''' Has the same declarations as _consultarComandoIncluir, bound to the update text. A new
    ''' column must be added to both builders and to both _incluir and _alterar, or the Item lookups
    ''' and the SQL fall out of step.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        Dim SQL = CreditoCofinsDALSQL._consultarSQLUpdate

        Dim Comando As New SqlCommand(SQL, conexao)

        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Comando.Parameters.Add("@No_AnoApuracao", SqlDbType.Int, 10, "No_AnoApuracao")
        Comando.Parameters.Add("@No_AnoCredito", SqlDbType.Int, 10, "No_AnoCredito")
        Comando.Parameters.Add("@No_MesApuracao", SqlDbType.Int, 10, "No_MesApuracao")
        Comando.Parameters.Add("@No_MesCredito", SqlDbType.Int, 10, "No_MesCredito")
        Comando.Parameters.Add("@Vl_Credito", SqlDbType.Decimal, 15, "Vl_Credito")
        Comando.Parameters.Add("@Vl_CreditoDisponivelParaUtilizacao", SqlDbType.Decimal, 15, "Vl_CreditoDisponivelParaUtilizacao")
        Comando.Parameters.Add("@Vl_CreditoExtemporaneo", SqlDbType.Decimal, 15, "Vl_CreditoExtemporaneo")
        Comando.Parameters.Add("@Vl_CreditoPeriodoFuturo", SqlDbType.Decimal, 15, "Vl_CreditoPeriodoFuturo")
        Comando.Parameters.Add("@Vl_CreditoUtilizadoEmPeriodosAnteriores", SqlDbType.Decimal, 15, "Vl_CreditoUtilizadoEmPeriodosAnteriores")
        Comando.Parameters.Add("@Vl_CreditoUtilizadoNessePeriodo", SqlDbType.Decimal, 15, "Vl_CreditoUtilizadoNessePeriodo")

        Return Comando

    End Function


    ''' <summary>
    ''' Declares the five key parameters for the delete text from _consultarSQLDelete. _excluir sets
    ''' their values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Int32, ByRef NoAnoApuracao As Int32, ByRef NoAnoCredito As Int32, ByRef NoMesApuracao As Int32, ByRef NoMesCredito As Int32) As DbCommand

        Dim SQL = CreditoCofinsDALSQL._consultarSQLDelete

        Dim Comando As New SqlCommand(SQL, conexao)

        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@No_AnoApuracao", SqlDbType.Int, 10, "No_AnoApuracao")
        Comando.Parameters.Add("@No_AnoCredito", SqlDbType.Int, 10, "No_AnoCredito")
        Comando.Parameters.Add("@No_MesApuracao", SqlDbType.Int, 10, "No_MesApuracao")
        Comando.Parameters.Add("@No_MesCredito", SqlDbType.Int, 10, "No_MesCredito")

        Return Comando

    End Function

    ''' <summary>
    ''' Declares the five key parameters for the text from _selectUpDateCheckSumDeRegistroPAFSQL.
    ''' _atualizarCheckSumDeRegistroPAF runs that text with ExecuteNonQuery after filling the key
    ''' values.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand

        Dim SQL = CreditoCofinsDALSQL._selectUpDateCheckSumDeRegistroPAFSQL

        Dim Comando As New SqlCommand(SQL, conexao)

        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@No_AnoApuracao", SqlDbType.Int, 10, "No_AnoApuracao")
        Comando.Parameters.Add("@No_AnoCredito", SqlDbType.Int, 10, "No_AnoCredito")
        Comando.Parameters.Add("@No_MesApuracao", SqlDbType.Int, 10, "No_MesApuracao")
        Comando.Parameters.Add("@No_MesCredito", SqlDbType.Int, 10, "No_MesCredito")

        Return Comando

    End Function


    ''' <summary>
    ''' Wraps the table checksum update text in a command with no parameters.
    ''' _atualizarCheckSumDeTabelaPAF runs it with ExecuteNonQuery.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand

        Dim SQL = CreditoCofinsDALSQL._selectUpDateCheckSumDeTabelaPAFSQL

        Dim Comando As New SqlCommand(SQL, conexao)


        Return Comando

    End Function

End Class
