' Reads and writes ICMS assessment rows in SQL Server, one row per CdPessoaUsuaria, NoAno and
' NoMes, and runs the checksum commands that go with them. The SQL text for every command comes
' from ApuracaoICMSDALSQL, and this class only adds typed parameters and values and then executes.
' Reads filter only on the key values that are non-zero. Writes get a command whose parameters
' have no values yet from a helper at the bottom, then set every value by name. Every method runs
' on the connection held by the BancoDeDados it receives. Every SqlException is wrapped in an
' ExecuteSqlException, and any other exception is thrown again.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Every public operation is a Private method reached only through IApuracaoICMSDAL, so callers
''' must hold the interface type. None of the methods assigns its ByRef arguments, so callers'
''' variables are never changed.
''' </summary>
Public Class ApuracaoICMSDALSqlServer : Implements IApuracaoICMSDAL

#Region "Consultar"

    ''' <summary>
    ''' Retorna uma coleção de ApuracaoICMS
    ''' </summary>
    ''' <returns>DataReader</returns>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdPessoaUsuaria As Integer = 0, Optional NoAno As Integer = 0, Optional NoMes As Integer = 0) As DbDataReader Implements IApuracaoICMSDAL._consultar

        ' The SQL builder gets the same three values that decide below which parameters are added.
        ' The text it returns must name exactly the parameters added here, or the command fails
        ' for a missing or an unused parameter.
        Dim SQL As String = ApuracaoICMSDALSQL._consultarSQLSelect(CdPessoaUsuaria, NoAno, NoMes)

        ' The command goes on the caller's connection, which ExecuteReader needs to be open
        ' already.
        Dim Cmd As New SqlCommand(SQL, BDados.Conexao)

        With Cmd

            ' Zero means "no filter" for each optional key, so its parameter is left out. A call
            ' with CdPessoaUsuaria 7, NoAno 0 and NoMes 3 adds only @CdPessoaUsuaria and @NoMes.
            ' Read queries use names without an underscore, such as @CdPessoaUsuaria, while the
            ' write commands use @Cd_PessoaUsuaria.
            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If

            If NoAno <> 0 Then
                .Parameters.Add("@NoAno", SqlDbType.Int)
                .Parameters("@NoAno").Value = NoAno
            End If

            If NoMes <> 0 Then
                .Parameters.Add("@NoMes", SqlDbType.Int)
                .Parameters("@NoMes").Value = NoMes
            End If

        End With

        Try

            ' The reader is returned open, and the caller must close it. While it stays open,
            ' ADO.NET does not allow another command on the same connection unless the connection
            ' string enables multiple active result sets.
            Return Cmd.ExecuteReader

        Catch Exc As SqlException

            ' The new exception's message is built from the failing command and the SqlException,
            ' and the original exception is kept as the inner exception so the server error number
            ' is still available.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, Exc), Exc)

        Catch Exc As Exception

            ' Any exception that is not a SqlException leaves the method without being wrapped.
            Throw Exc

        End Try

    End Function

    ''' <summary>
    ''' Retorna um objeto ApuracaoICMS
    ''' </summary>
    ''' <returns>DataReader</returns>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoAno As Integer, ByRef NoMes As Integer) As DbDataReader Implements IApuracaoICMSDAL._obter

        ' _obter builds its parameters the same way as _consultar, but all three keys are required
        ' arguments. A zero key still removes that filter, so the reader can hold more than one
        ' row.
        Dim SQL As String = ApuracaoICMSDALSQL._obterSQLSelect(CdPessoaUsuaria, NoAno, NoMes)

        Dim Cmd As New SqlCommand(SQL, BDados.Conexao)

        With Cmd

            ' The same zero check as in _consultar keeps the parameter set in step with the SQL
            ' built from these same values.
            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If

            If NoAno <> 0 Then
                .Parameters.Add("@NoAno", SqlDbType.Int)
                .Parameters("@NoAno").Value = NoAno
            End If

            If NoMes <> 0 Then
                .Parameters.Add("@NoMes", SqlDbType.Int)
                .Parameters("@NoMes").Value = NoMes
            End If

        End With

        Try

            ' As in _consultar, the caller owns the reader and must close it.
            Return Cmd.ExecuteReader

        Catch Exc As SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, Exc), Exc)

        Catch Exc As Exception

            Throw Exc

        End Try

    End Function

#End Region

#Region "Incluir"

    ''' <summary>
    ''' Inclui um objeto ApuracaoICMS
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ApuracaoICMSBO As ApuracaoICMSBO) Implements IApuracaoICMSDAL._incluir


        ' The helper returns the INSERT command with all twenty parameters declared and no values
        ' set. Each one must get a value below, because ADO.NET rejects a parameter whose Value
        ' was never assigned.
        Dim Cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With Cmd

            ' The outer With is on Cmd and the inner one is on the BO, so the parameter lookups
            ' name Cmd explicitly while the dotted members read from ApuracaoICMSBO.
            With ApuracaoICMSBO

                ' The key fields are integers, and zero is written as SQL NULL. A BO with NoMes 0
                ' inserts NULL into No_Mes rather than 0.
                If .CdPessoaUsuaria <> 0 Then
                    Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    Cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If

                ' The other fields are tested with IsDBNull. A field holding DBNull.Value becomes
                ' a database NULL, and any other value is sent as it is, so a numeric zero here is
                ' stored as zero and not as NULL.
                If Not IsDBNull(.IcSincronizado) Then
                    Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    Cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If

                If .NoAno <> 0 Then
                    Cmd.Parameters("@No_Ano").Value = .NoAno
                Else
                    Cmd.Parameters("@No_Ano").Value = Convert.DBNull
                End If

                If Not IsDBNull(.NoFolhaInicialRegistroEntrada) Then
                    Cmd.Parameters("@No_FolhaInicialRegistroEntrada").Value = .NoFolhaInicialRegistroEntrada
                Else
                    Cmd.Parameters("@No_FolhaInicialRegistroEntrada").Value = Convert.DBNull
                End If

                If Not IsDBNull(.NoFolhaInicialRegistroSaida) Then
                    Cmd.Parameters("@No_FolhaInicialRegistroSaida").Value = .NoFolhaInicialRegistroSaida
                Else
                    Cmd.Parameters("@No_FolhaInicialRegistroSaida").Value = Convert.DBNull
                End If

                If .NoMes <> 0 Then
                    Cmd.Parameters("@No_Mes").Value = .NoMes
                Else
                    Cmd.Parameters("@No_Mes").Value = Convert.DBNull
                End If

                ' The fourteen Vl_ fields follow one pattern and are declared as Decimal with size
                ' 15 in _consultarComandoIncluir. A new column needs a parameter there, a block
                ' here and a matching placeholder in the INSERT text.
                If Not IsDBNull(.VlAjusteCredito2ICMS) Then
                    Cmd.Parameters("@Vl_AjusteCredito2ICMS").Value = .VlAjusteCredito2ICMS
                Else
                    Cmd.Parameters("@Vl_AjusteCredito2ICMS").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlAjusteCreditoICMS) Then
                    Cmd.Parameters("@Vl_AjusteCreditoICMS").Value = .VlAjusteCreditoICMS
                Else
                    Cmd.Parameters("@Vl_AjusteCreditoICMS").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlAjusteDebito2ICMS) Then
                    Cmd.Parameters("@Vl_AjusteDebito2ICMS").Value = .VlAjusteDebito2ICMS
                Else
                    Cmd.Parameters("@Vl_AjusteDebito2ICMS").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlAjusteDebitoICMS) Then
                    Cmd.Parameters("@Vl_AjusteDebitoICMS").Value = .VlAjusteDebitoICMS
                Else
                    Cmd.Parameters("@Vl_AjusteDebitoICMS").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlARecolherICMS) Then
                    Cmd.Parameters("@Vl_ARecolherICMS").Value = .VlARecolherICMS
                Else
                    Cmd.Parameters("@Vl_ARecolherICMS").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlDebitoEspecialICMS) Then
                    Cmd.Parameters("@Vl_DebitoEspecialICMS").Value = .VlDebitoEspecialICMS
                Else
                    Cmd.Parameters("@Vl_DebitoEspecialICMS").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlDebitoICMS) Then
                    Cmd.Parameters("@Vl_DebitoICMS").Value = .VlDebitoICMS
                Else
                    Cmd.Parameters("@Vl_DebitoICMS").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlDeducoesICMS) Then
                    Cmd.Parameters("@Vl_DeducoesICMS").Value = .VlDeducoesICMS
                Else
                    Cmd.Parameters("@Vl_DeducoesICMS").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlEstornoCreditoICMS) Then
                    Cmd.Parameters("@Vl_EstornoCreditoICMS").Value = .VlEstornoCreditoICMS
                Else
                    Cmd.Parameters("@Vl_EstornoCreditoICMS").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlEstornoDebitoICMS) Then
                    Cmd.Parameters("@Vl_EstornoDebitoICMS").Value = .VlEstornoDebitoICMS
                Else
                    Cmd.Parameters("@Vl_EstornoDebitoICMS").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlSaldoICMS) Then
                    Cmd.Parameters("@Vl_SaldoICMS").Value = .VlSaldoICMS
                Else
                    Cmd.Parameters("@Vl_SaldoICMS").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlSaldoICMSATransportar) Then
                    Cmd.Parameters("@Vl_SaldoICMSATransportar").Value = .VlSaldoICMSATransportar
                Else
                    Cmd.Parameters("@Vl_SaldoICMSATransportar").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlSaldoICMSMesAnterior) Then
                    Cmd.Parameters("@Vl_SaldoICMSMesAnterior").Value = .VlSaldoICMSMesAnterior
                Else
                    Cmd.Parameters("@Vl_SaldoICMSMesAnterior").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlTotalCreditoICMS) Then
                    Cmd.Parameters("@Vl_TotalCreditoICMS").Value = .VlTotalCreditoICMS
                Else
                    Cmd.Parameters("@Vl_TotalCreditoICMS").Value = Convert.DBNull
                End If

            End With

            Try
                ' The command runs with no explicit transaction. Any transaction has to be handled
                ' through the connection in BDados.
                .ExecuteNonQuery()
            Catch Exc As SqlException
                ' The exception is wrapped the same way as in the read methods, so the caller sees
                ' the parameter values that were sent with the failed INSERT.
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, Exc), Exc)
            Catch Exc As Exception
                Throw Exc
            End Try

        End With

    End Sub

#End Region

#Region "Alterar"

    ''' <summary>
    ''' Atualiza um objeto ApuracaoICMS
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ApuracaoICMSBO As ApuracaoICMSBO) Implements IApuracaoICMSDAL._alterar

        ' _alterar repeats _incluir field for field, but uses the UPDATE command. The two
        ' parameter lists in the helpers are identical, so a column added to one method must be
        ' added to the other.
        Dim Cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With Cmd

            With ApuracaoICMSBO

                ' The keys are set here as well. A zero key becomes NULL, so it matches no row if
                ' the UPDATE text filters on the key columns.
                If .CdPessoaUsuaria <> 0 Then
                    Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    Cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If

                ' As in _incluir, only a DBNull value becomes NULL, and every other value
                ' overwrites the stored column.
                If Not IsDBNull(.IcSincronizado) Then
                    Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    Cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If

                If .NoAno <> 0 Then
                    Cmd.Parameters("@No_Ano").Value = .NoAno
                Else
                    Cmd.Parameters("@No_Ano").Value = Convert.DBNull
                End If

                If Not IsDBNull(.NoFolhaInicialRegistroEntrada) Then
                    Cmd.Parameters("@No_FolhaInicialRegistroEntrada").Value = .NoFolhaInicialRegistroEntrada
                Else
                    Cmd.Parameters("@No_FolhaInicialRegistroEntrada").Value = Convert.DBNull
                End If

                If Not IsDBNull(.NoFolhaInicialRegistroSaida) Then
                    Cmd.Parameters("@No_FolhaInicialRegistroSaida").Value = .NoFolhaInicialRegistroSaida
                Else
                    Cmd.Parameters("@No_FolhaInicialRegistroSaida").Value = Convert.DBNull
                End If

                If .NoMes <> 0 Then
                    Cmd.Parameters("@No_Mes").Value = .NoMes
                Else
                    Cmd.Parameters("@No_Mes").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlAjusteCredito2ICMS) Then
                    Cmd.Parameters("@Vl_AjusteCredito2ICMS").Value = .VlAjusteCredito2ICMS
                Else
                    Cmd.Parameters("@Vl_AjusteCredito2ICMS").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlAjusteCreditoICMS) Then
                    Cmd.Parameters("@Vl_AjusteCreditoICMS").Value = .VlAjusteCreditoICMS
                Else
                    Cmd.Parameters("@Vl_AjusteCreditoICMS").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlAjusteDebito2ICMS) Then
                    Cmd.Parameters("@Vl_AjusteDebito2ICMS").Value = .VlAjusteDebito2ICMS
                Else
                    Cmd.Parameters("@Vl_AjusteDebito2ICMS").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlAjusteDebitoICMS) Then
                    Cmd.Parameters("@Vl_AjusteDebitoICMS").Value = .VlAjusteDebitoICMS
                Else
                    Cmd.Parameters("@Vl_AjusteDebitoICMS").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlARecolherICMS) Then
                    Cmd.Parameters("@Vl_ARecolherICMS").Value = .VlARecolherICMS
                Else
                    Cmd.Parameters("@Vl_ARecolherICMS").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlDebitoEspecialICMS) Then
                    Cmd.Parameters("@Vl_DebitoEspecialICMS").Value = .VlDebitoEspecialICMS
                Else
                    Cmd.Parameters("@Vl_DebitoEspecialICMS").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlDebitoICMS) Then
                    Cmd.Parameters("@Vl_DebitoICMS").Value = .VlDebitoICMS
                Else
                    Cmd.Parameters("@Vl_DebitoICMS").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlDeducoesICMS) Then
                    Cmd.Parameters("@Vl_DeducoesICMS").Value = .VlDeducoesICMS
                Else
                    Cmd.Parameters("@Vl_DeducoesICMS").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlEstornoCreditoICMS) Then
                    Cmd.Parameters("@Vl_EstornoCreditoICMS").Value = .VlEstornoCreditoICMS
                Else
                    Cmd.Parameters("@Vl_EstornoCreditoICMS").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlEstornoDebitoICMS) Then
                    Cmd.Parameters("@Vl_EstornoDebitoICMS").Value = .VlEstornoDebitoICMS
                Else
                    Cmd.Parameters("@Vl_EstornoDebitoICMS").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlSaldoICMS) Then
                    Cmd.Parameters("@Vl_SaldoICMS").Value = .VlSaldoICMS
                Else
                    Cmd.Parameters("@Vl_SaldoICMS").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlSaldoICMSATransportar) Then
                    Cmd.Parameters("@Vl_SaldoICMSATransportar").Value = .VlSaldoICMSATransportar
                Else
                    Cmd.Parameters("@Vl_SaldoICMSATransportar").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlSaldoICMSMesAnterior) Then
                    Cmd.Parameters("@Vl_SaldoICMSMesAnterior").Value = .VlSaldoICMSMesAnterior
                Else
                    Cmd.Parameters("@Vl_SaldoICMSMesAnterior").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlTotalCreditoICMS) Then
                    Cmd.Parameters("@Vl_TotalCreditoICMS").Value = .VlTotalCreditoICMS
                Else
                    Cmd.Parameters("@Vl_TotalCreditoICMS").Value = Convert.DBNull
                End If

            End With

            Try
                ' The number of affected rows is discarded, so updating a row that does not exist
                ' raises no error here.
                .ExecuteNonQuery()
            Catch Exc As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, Exc), Exc)
            Catch Exc As Exception
                Throw Exc
            End Try

        End With

    End Sub

#End Region

#Region "Excluir"

    ''' <summary>
    ''' Exclui um objeto ApuracaoICMS
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoAno As Integer, ByRef NoMes As Integer) Implements IApuracaoICMSDAL._excluir

        ' The helper receives the key values but only declares the three parameters, and the
        ' values are assigned on the next lines.
        Dim Cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, NoAno, NoMes)

        With Cmd

            ' Unlike the other write methods, the keys are passed without the zero-to-NULL rule,
            ' so a zero key is sent as the integer 0.
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@No_Ano").Value = NoAno
            .Parameters("@No_Mes").Value = NoMes

            Try
                ' The affected-row count is ignored here too, so deleting a missing row is silent.
                .ExecuteNonQuery()
            Catch Exc As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, Exc), Exc)
            Catch Exc As Exception
                Throw Exc
            End Try

        End With

    End Sub

#End Region

#Region "Existe"

    ''' <summary>
    ''' Consulta por CdPessoaUsuaria/NoAno/NoMes
    ''' </summary>
    ''' <returns>Boolean</returns>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoAno As Integer, ByRef NoMes As Integer) As Boolean Implements IApuracaoICMSDAL._existe

        ' The existence query is built like the read queries, with the same rule that a zero key
        ' removes its filter and its parameter.
        Dim SQL As String = ApuracaoICMSDALSQL._existeSQLSelect(CdPessoaUsuaria, NoAno, NoMes)

        Dim Cmd As New SqlCommand(SQL, BDados.Conexao)

        With Cmd

            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If

            If NoAno <> 0 Then
                .Parameters.Add("@NoAno", SqlDbType.Int)
                .Parameters("@NoAno").Value = NoAno
            End If

            If NoMes <> 0 Then
                .Parameters.Add("@NoMes", SqlDbType.Int)
                .Parameters("@NoMes").Value = NoMes
            End If

        End With

        Try

            ' ExecuteScalar returns the first column of the first row, or Nothing when there are
            ' no rows. The result is converted to String implicitly.
            Dim Retorno As String = Cmd.ExecuteScalar()

            ' In Visual Basic, string comparison treats Nothing as equal to String.Empty. So no
            ' row gives False, and any non-empty first value gives True.
            If Retorno <> String.Empty Then
                Return True
            End If

            Return False

        Catch Exc As SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, Exc), Exc)

        Catch Exc As Exception

            Throw Exc

        End Try

    End Function

#End Region

#Region "Consultar Genéricos"

    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IApuracaoICMSDAL._consultarIdentificador

        ' The identifier query takes no parameters, so the SQL text alone decides which value
        ' comes back.
        Dim SQL As String = ApuracaoICMSDALSQL._consultarSQLSelectIdentificador

        Dim Cmd As New SqlCommand(SQL, BDados.Conexao)

        Try

            ' The scalar is converted implicitly to Integer on return, so the query's first value
            ' must be numeric.
            Return Cmd.ExecuteScalar()

        Catch Exc As SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, Exc), Exc)

        Catch Exc As Exception

            Throw Exc

        End Try

    End Function

#End Region

#Region "Consultar CheckSUm de Tabela"

    ''' <summary>
    ''' Retorna o NoChecksum do registro
    ''' </summary>
    ''' <returns>Integer</returns>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoAno As Integer, ByRef NoMes As Integer) As Integer Implements IApuracaoICMSDAL._obterNoCheckSum

        ' This is the same optional-key pattern as _consultar, aimed at the query that returns the
        ' stored checksum for one period.
        Dim SQL As String = ApuracaoICMSDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NoAno, NoMes)

        Dim Cmd As New SqlCommand(SQL, BDados.Conexao)

        With Cmd

            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If

            If NoAno <> 0 Then
                .Parameters.Add("@NoAno", SqlDbType.Int)
                .Parameters("@NoAno").Value = NoAno
            End If

            If NoMes <> 0 Then
                .Parameters.Add("@NoMes", SqlDbType.Int)
                .Parameters("@NoMes").Value = NoMes
            End If

        End With

        Try
            ' The scalar query is run twice. The first run only tests for a database NULL, which
            ' becomes 0, and the second run supplies the value returned. When no row is found,
            ' ExecuteScalar returns Nothing, which converts to 0 on return.
            If IsDBNull(Cmd.ExecuteScalar) Then
                Return 0
            End If
            Return Cmd.ExecuteScalar()
        Catch Exc As SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, Exc), Exc)

        Catch Exc As Exception

            Throw Exc

        End Try

    End Function

#End Region

#Region "Atualizar CheckSUm de Registro PAF"

    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ApuracaoICMSBO As ApuracaoICMSBO) Implements IApuracaoICMSDAL._atualizarCheckSumDeRegistroPAF

        ' Only the three key parameters exist on this command, so no other BO field reaches the
        ' database through it.
        Dim Cmd As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With Cmd

            With ApuracaoICMSBO

                ' The same zero-to-NULL rule as in _incluir applies to each key.
                If .CdPessoaUsuaria <> 0 Then
                    Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    Cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If

                If .NoAno <> 0 Then
                    Cmd.Parameters("@No_Ano").Value = .NoAno
                Else
                    Cmd.Parameters("@No_Ano").Value = Convert.DBNull
                End If

                If .NoMes <> 0 Then
                    Cmd.Parameters("@No_Mes").Value = .NoMes
                Else
                    Cmd.Parameters("@No_Mes").Value = Convert.DBNull
                End If
            End With

            Try
                ' The statement's effect depends entirely on the SQL from
                ' _selectUpDateCheckSumDeRegistroPAFSQL, and no result is read back.
                .ExecuteNonQuery()
            Catch Exc As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, Exc), Exc)
            Catch Exc As Exception
                Throw Exc
            End Try

        End With

    End Sub

#End Region

#Region "Atualizar CheckSUm de Tabela PAF"

    ''' <summary>
    ''' The command has no parameters and acts on the table as a whole, not on one period.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IApuracaoICMSDAL._atualizarCheckSumDeTabelaPAF

        Dim Cmd As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        With Cmd

            Try
                .ExecuteNonQuery()
            Catch Exc As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, Exc), Exc)
            Catch Exc As Exception
                Throw Exc
            End Try

        End With

    End Sub

#End Region

    ''' <summary>
    ''' Returns True only when the validation query's scalar equals 0, and any other number gives
    ''' False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IApuracaoICMSDAL._validarCheckSumDeTabelaPAF

        Dim SQL As String = ApuracaoICMSDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        Dim Cmd As New SqlCommand(SQL, BDados.Conexao)

        ' Retorno starts as False so that only a zero result changes it.
        Dim Retorno As Boolean = False

        Try

            ' The scalar is compared with 0 through late binding, so the query must return
            ' something comparable with an integer.
            If Cmd.ExecuteScalar() = 0 Then
                Retorno = True
            End If

            Return Retorno

        Catch Exc As SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, Exc), Exc)

        Catch Exc As Exception

            Throw Exc

        End Try

    End Function

    ''' <summary>
    ''' Validates the checksum of the single row whose key comes from the BO. As with the table
    ''' check, a scalar of 0 means True.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ApuracaoICMSBO As ApuracaoICMSBO) As Boolean Implements IApuracaoICMSDAL._validarCheckSumDeRegistroPAF

        Dim SQL As String = ApuracaoICMSDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        Dim Cmd As New SqlCommand(SQL, BDados.Conexao)

        ' A Boolean local starts as False in Visual Basic, so any non-zero result returns False.
        Dim Retorno As Boolean

        ' These parameters are declared here rather than in a helper, and they use the underscore
        ' names that the write commands use, which the validation SQL must match.
        Cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Cmd.Parameters.Add("@No_Ano", SqlDbType.Int, 10, "No_Ano")
        Cmd.Parameters.Add("@No_Mes", SqlDbType.Int, 10, "No_Mes")

        With ApuracaoICMSBO

            ' A zero key is sent as NULL, so a BO without a key compares against NULL in the
            ' validation query.
            If .CdPessoaUsuaria <> 0 Then
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .NoAno <> 0 Then
                Cmd.Parameters("@No_Ano").Value = .NoAno
            Else
                Cmd.Parameters("@No_Ano").Value = Convert.DBNull
            End If

            If .NoMes <> 0 Then
                Cmd.Parameters("@No_Mes").Value = .NoMes
            Else
                Cmd.Parameters("@No_Mes").Value = Convert.DBNull
            End If

        End With

        Try

            If Cmd.ExecuteScalar() = 0 Then
                Retorno = True
            End If

            Return Retorno

        Catch Exc As SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, Exc), Exc)

        Catch Exc As Exception

            Throw Exc

        End Try

    End Function


#Region "Métodos Auxiliares"

    ''' <summary>
    ''' Builds the INSERT command with twenty parameters and no values. The source column names only
    ''' take effect when the command is used by a DataAdapter, because the methods here set Value
    ''' directly.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        Dim SQL As String = ApuracaoICMSDALSQL._consultarSQLInsert()

        Dim Cmd As New SqlCommand(SQL, conexao)
        With Cmd
            ' Parameter names must match the placeholders in _consultarSQLInsert exactly. _incluir
            ' looks each one up by this name and fails if it is missing.
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            ' Ic_Sincronizado is the only Bit parameter. No_ parameters are Int, and all Vl_
            ' parameters are Decimal.
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_Ano", SqlDbType.Int, 10, "No_Ano")
            .Parameters.Add("@No_FolhaInicialRegistroEntrada", SqlDbType.Int, 10, "No_FolhaInicialRegistroEntrada")
            .Parameters.Add("@No_FolhaInicialRegistroSaida", SqlDbType.Int, 10, "No_FolhaInicialRegistroSaida")
            .Parameters.Add("@No_Mes", SqlDbType.Int, 10, "No_Mes")
            .Parameters.Add("@Vl_AjusteCredito2ICMS", SqlDbType.Decimal, 15, "Vl_AjusteCredito2ICMS")
            .Parameters.Add("@Vl_AjusteCreditoICMS", SqlDbType.Decimal, 15, "Vl_AjusteCreditoICMS")
            .Parameters.Add("@Vl_AjusteDebito2ICMS", SqlDbType.Decimal, 15, "Vl_AjusteDebito2ICMS")
            .Parameters.Add("@Vl_AjusteDebitoICMS", SqlDbType.Decimal, 15, "Vl_AjusteDebitoICMS")
            .Parameters.Add("@Vl_ARecolherICMS", SqlDbType.Decimal, 15, "Vl_ARecolherICMS")
            .Parameters.Add("@Vl_DebitoEspecialICMS", SqlDbType.Decimal, 15, "Vl_DebitoEspecialICMS")
            .Parameters.Add("@Vl_DebitoICMS", SqlDbType.Decimal, 15, "Vl_DebitoICMS")
            .Parameters.Add("@Vl_DeducoesICMS", SqlDbType.Decimal, 15, "Vl_DeducoesICMS")
            .Parameters.Add("@Vl_EstornoCreditoICMS", SqlDbType.Decimal, 15, "Vl_EstornoCreditoICMS")
            .Parameters.Add("@Vl_EstornoDebitoICMS", SqlDbType.Decimal, 15, "Vl_EstornoDebitoICMS")
            .Parameters.Add("@Vl_SaldoICMS", SqlDbType.Decimal, 15, "Vl_SaldoICMS")
            .Parameters.Add("@Vl_SaldoICMSATransportar", SqlDbType.Decimal, 15, "Vl_SaldoICMSATransportar")
            .Parameters.Add("@Vl_SaldoICMSMesAnterior", SqlDbType.Decimal, 15, "Vl_SaldoICMSMesAnterior")
            .Parameters.Add("@Vl_TotalCreditoICMS", SqlDbType.Decimal, 15, "Vl_TotalCreditoICMS")
        End With

        Return Cmd

    End Function

    ''' <summary>
    ''' Builds the UPDATE command with the same twenty declarations as the INSERT command, so the
    ''' SQL from _consultarSQLUpdate must use the same placeholder names.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        Dim SQL As String = ApuracaoICMSDALSQL._consultarSQLUpdate()

        Dim Cmd As New SqlCommand(SQL, conexao)
        With Cmd
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_Ano", SqlDbType.Int, 10, "No_Ano")
            .Parameters.Add("@No_FolhaInicialRegistroEntrada", SqlDbType.Int, 10, "No_FolhaInicialRegistroEntrada")
            .Parameters.Add("@No_FolhaInicialRegistroSaida", SqlDbType.Int, 10, "No_FolhaInicialRegistroSaida")
            .Parameters.Add("@No_Mes", SqlDbType.Int, 10, "No_Mes")
            .Parameters.Add("@Vl_AjusteCredito2ICMS", SqlDbType.Decimal, 15, "Vl_AjusteCredito2ICMS")
            .Parameters.Add("@Vl_AjusteCreditoICMS", SqlDbType.Decimal, 15, "Vl_AjusteCreditoICMS")
            .Parameters.Add("@Vl_AjusteDebito2ICMS", SqlDbType.Decimal, 15, "Vl_AjusteDebito2ICMS")
            .Parameters.Add("@Vl_AjusteDebitoICMS", SqlDbType.Decimal, 15, "Vl_AjusteDebitoICMS")
            .Parameters.Add("@Vl_ARecolherICMS", SqlDbType.Decimal, 15, "Vl_ARecolherICMS")
            .Parameters.Add("@Vl_DebitoEspecialICMS", SqlDbType.Decimal, 15, "Vl_DebitoEspecialICMS")
            .Parameters.Add("@Vl_DebitoICMS", SqlDbType.Decimal, 15, "Vl_DebitoICMS")
            .Parameters.Add("@Vl_DeducoesICMS", SqlDbType.Decimal, 15, "Vl_DeducoesICMS")
            .Parameters.Add("@Vl_EstornoCreditoICMS", SqlDbType.Decimal, 15, "Vl_EstornoCreditoICMS")
            .Parameters.Add("@Vl_EstornoDebitoICMS", SqlDbType.Decimal, 15, "Vl_EstornoDebitoICMS")
            .Parameters.Add("@Vl_SaldoICMS", SqlDbType.Decimal, 15, "Vl_SaldoICMS")
            .Parameters.Add("@Vl_SaldoICMSATransportar", SqlDbType.Decimal, 15, "Vl_SaldoICMSATransportar")
            .Parameters.Add("@Vl_SaldoICMSMesAnterior", SqlDbType.Decimal, 15, "Vl_SaldoICMSMesAnterior")
            .Parameters.Add("@Vl_TotalCreditoICMS", SqlDbType.Decimal, 15, "Vl_TotalCreditoICMS")
        End With

        Return Cmd

    End Function

    ''' <summary>
    ''' Only the three key parameters are declared, and the key arguments are not read here, because
    ''' _excluir assigns the values afterwards.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef NoAno As Integer, ByRef NoMes As Integer) As DbCommand

        Dim SQL As String = ApuracaoICMSDALSQL._consultarSQLDelete()

        Dim Cmd As New SqlCommand(SQL, conexao)
        With Cmd
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@No_Ano", SqlDbType.Int, 10, "No_Ano")
            .Parameters.Add("@No_Mes", SqlDbType.Int, 10, "No_Mes")
        End With

        Return Cmd

    End Function

    ''' <summary>
    ''' Declares the three key parameters for the per-row checksum command, and
    ''' _atualizarCheckSumDeRegistroPAF fills them from the BO.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand

        Dim SQL As String = ApuracaoICMSDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        Dim Cmd As New SqlCommand(SQL, conexao)
        With Cmd
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@No_Ano", SqlDbType.Int, 10, "No_Ano")
            .Parameters.Add("@No_Mes", SqlDbType.Int, 10, "No_Mes")
        End With

        Return Cmd

    End Function

    ''' <summary>
    ''' This command has no parameters, so it can run with no prior setup.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand

        Dim SQL As String = ApuracaoICMSDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        Dim Cmd As New SqlCommand(SQL, conexao)

        Return Cmd

    End Function

#End Region

End Class
