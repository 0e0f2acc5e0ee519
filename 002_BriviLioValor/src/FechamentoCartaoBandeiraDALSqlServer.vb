' Reads and writes FechamentoCartaoBandeira rows in SQL Server and runs the stored procedures that
' update card receivables for a user. Each method builds a new SqlCommand on BDados.Conexao, binds
' its parameters, executes it and returns the result. The SQL text comes from
' FechamentoCartaoBandeiraDALSQL, except for the five stored procedures, which are called by name.
' Insert, update and delete use commands prepared by the builders in the lower region, and the
' caller then fills in the values. The class never opens or closes the connection, so the caller
' must pass one that is already open. Any SqlException is rethrown as an ExecuteSqlException whose
' message is built from the failing command.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor


''' <summary>
''' The class holds no fields, and each call creates its own command, so no state carries over
''' between calls. Every DAL method is Private but implements an interface member, so callers can
''' reach them only through an IFechamentoCartaoBandeiraDAL reference.
''' </summary>
Public Class FechamentoCartaoBandeiraDALSqlServer
    Implements IFechamentoCartaoBandeiraDAL
    
#Region " Métodos DAL "
''' <summary>
''' Informa todos os FechamentoCartaoBandeira de acordo com os dados informados.
''' </summary>
''' <returns>DbDataReader com os objetos FechamentoCartaoBandeira preenchidos.</returns>
Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdBandeiraCartao As Integer = Nothing, Optional ByVal CdFechamentoCartao As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing) As Common.DbDataReader Implements IFechamentoCartaoBandeiraDAL._consultar

	    ' The SQL builder gets the same three codes that decide which parameters are bound below.
	    ' The text it returns must refer only to the placeholders whose codes are nonzero, or SQL
	    ' Server reports an undeclared variable.
	    Dim SQL As String = FechamentoCartaoBandeiraDALSQL._consultarSQLSelect(CdBandeiraCartao, CdFechamentoCartao, CdPessoaUsuaria)
        Dim comando As New SqlCommand(SQL, BDados.Conexao)

        ' For an Integer, Nothing is 0, so this test means "nonzero". A code of 0 is treated as
        ' "no filter" and its parameter is left out. For example, (5, 0, 3) binds only
        ' @CdBandeiraCartao and @CdPessoaUsuaria.
        If CdBandeiraCartao <> Nothing Then
           With comando
               .Parameters.Add("@CdBandeiraCartao", SqlDbType.Int)
               .Parameters("@CdBandeiraCartao").Value = CdBandeiraCartao
           End With
        End If
        If CdFechamentoCartao <> Nothing Then
           With comando
               .Parameters.Add("@CdFechamentoCartao", SqlDbType.Int)
               .Parameters("@CdFechamentoCartao").Value = CdFechamentoCartao
           End With
        End If
        If CdPessoaUsuaria <> Nothing Then
           With comando
               .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
               .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
           End With
        End If

        Try
            ' The reader is returned still open on the caller's connection. The caller must close
            ' it before running another command on that connection, unless that connection allows
            ' multiple active result sets.
            Return comando.ExecuteReader
        Catch ex As SqlException
            ' The wrapped exception keeps the original SqlException as its inner exception, and
            ' its message merges the command with the error, so the failing statement and its
            ' parameter values travel with the error.
            Dim msg As String = ParaString.MergeSqlEParametro(comando, ex)
            Throw New ExecuteSqlException(msg, ex)
        Catch ex As Exception
            ' Other exceptions, such as a closed connection, are passed up unwrapped.
            Throw ex
        End Try

    End Function

''' <summary>
''' Informa o FechamentoCartaoBandeira de acordo com o identificador exclusivo.
''' </summary>
''' <returns>DbDataReader com o objeto FechamentoCartaoBandeira preenchido.</returns>
Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdBandeiraCartao As Integer, ByRef CdFechamentoCartao As Integer, ByRef CdPessoaUsuaria As Integer) As Common.DbDataReader Implements IFechamentoCartaoBandeiraDAL._obter

	    ' Uses the same binding rule as _consultar, where a zero code leaves out its parameter.
	    ' The ByRef codes are only read here and never written back.
	    Dim SQL As String = FechamentoCartaoBandeiraDALSQL._obterSQLSelect(CdBandeiraCartao, CdFechamentoCartao, CdPessoaUsuaria)
        Dim comando As New SqlCommand(SQL, BDados.Conexao)

        If CdBandeiraCartao <> Nothing Then
           With comando
               .Parameters.Add("@CdBandeiraCartao", SqlDbType.Int)
               .Parameters("@CdBandeiraCartao").Value = CdBandeiraCartao
           End With
        End If
        If CdFechamentoCartao <> Nothing Then
           With comando
               .Parameters.Add("@CdFechamentoCartao", SqlDbType.Int)
               .Parameters("@CdFechamentoCartao").Value = CdFechamentoCartao
           End With
        End If
        If CdPessoaUsuaria <> Nothing Then
           With comando
               .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
               .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
           End With
        End If

        Try
            ' Like _consultar, this returns an open reader that the caller must close.
            Return comando.ExecuteReader
        Catch ex As SqlException
            Dim msg As String = ParaString.MergeSqlEParametro(comando, ex)
            Throw New ExecuteSqlException(msg, ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

''' <summary>
''' Inclui um novo FechamentoCartaoBandeira.
''' </summary>
''' <param name="FechamentoCartaoBandeiraBO">Objeto length preenchido com os dados que serão incluídos.</param>
Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef FechamentoCartaoBandeiraBO As FechamentoCartaoBandeiraBO) Implements IFechamentoCartaoBandeiraDAL._incluir
        
        ' The builder returns a command whose five parameters already exist with no values. Their
        ' names contain an underscore (@Cd_BandeiraCartao), unlike the select parameters
        ' (@CdBandeiraCartao), so the insert SQL must use the underscore names.
        Dim comando As DbCommand = Me._consultarComandoIncluir(BDados.Conexao)

        With FechamentoCartaoBandeiraBO
            ' A zero code is sent as NULL rather than 0. For example, a BO with CdPessoaUsuaria =
            ' 0 inserts NULL into that column.
            If .CdBandeiraCartao <> Nothing Then comando.Parameters("@Cd_BandeiraCartao").Value = .CdBandeiraCartao Else comando.Parameters("@Cd_BandeiraCartao").Value = Convert.DBNull
            If .CdFechamentoCartao <> Nothing Then comando.Parameters("@Cd_FechamentoCartao").Value = .CdFechamentoCartao Else comando.Parameters("@Cd_FechamentoCartao").Value = Convert.DBNull
            If .CdPessoaUsuaria <> Nothing Then comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            ' These two values are checked with IsDBNull, not against zero, so they become NULL
            ' only when the property holds DBNull.Value. A False or 0 is sent as is.
            If Not IsDBNull(.IcSincronizado) Then comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            If Not IsDBNull(.VlVenda) Then comando.Parameters("@Vl_Venda").Value = .VlVenda Else comando.Parameters("@Vl_Venda").Value = Convert.DBNull
        End With

        Try
            ' The count of affected rows is discarded, so an insert that writes nothing raises no
            ' error here.
            comando.ExecuteNonQuery()
Catch ex As SqlException
            Dim msg As String = ParaString.MergeSqlEParametro(comando, ex)
            Throw New ExecuteSqlException(msg, ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

''' <summary>
''' Altera um FechamentoCartaoBandeira.
''' </summary>
''' <param name="FechamentoCartaoBandeiraBO">Objeto length preenchido com os dados que serão alterados.</param>
Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef FechamentoCartaoBandeiraBO As FechamentoCartaoBandeiraBO) Implements IFechamentoCartaoBandeiraDAL._alterar
        
        ' The update command carries the same five parameters as the insert, including the three
        ' codes, and the update SQL decides how each one is used.
        Dim comando As DbCommand = Me._consultarComandoAtualizar(BDados.Conexao)

        With FechamentoCartaoBandeiraBO
            ' Uses the same value mapping as _incluir: a zero code is sent as NULL, and the two
            ' data fields follow IsDBNull.
            If .CdBandeiraCartao <> Nothing Then comando.Parameters("@Cd_BandeiraCartao").Value = .CdBandeiraCartao Else comando.Parameters("@Cd_BandeiraCartao").Value = Convert.DBNull
            If .CdFechamentoCartao <> Nothing Then comando.Parameters("@Cd_FechamentoCartao").Value = .CdFechamentoCartao Else comando.Parameters("@Cd_FechamentoCartao").Value = Convert.DBNull
            If .CdPessoaUsuaria <> Nothing Then comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            If Not IsDBNull(.IcSincronizado) Then comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            If Not IsDBNull(.VlVenda) Then comando.Parameters("@Vl_Venda").Value = .VlVenda Else comando.Parameters("@Vl_Venda").Value = Convert.DBNull
        End With

        Try
            comando.ExecuteNonQuery()
Catch ex As SqlException
            Dim msg As String = ParaString.MergeSqlEParametro(comando, ex)
            Throw New ExecuteSqlException(msg, ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

''' <summary>
''' Exclui um FechamentoCartaoBandeira.
''' </summary>
Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdBandeiraCartao As Integer, ByRef CdFechamentoCartao As Integer, ByRef CdPessoaUsuaria As Integer) Implements IFechamentoCartaoBandeiraDAL._excluir
        
        ' The builder declares the three key parameters with no values, and the assignments below
        ' fill them in.
        Dim comando As DbCommand = Me._consultarComandoExcluir(BDados.Conexao, CdBandeiraCartao, CdFechamentoCartao, CdPessoaUsuaria)

        ' Unlike _incluir, the values are assigned directly, so a zero code is sent as 0 and not
        ' as NULL.
        comando.Parameters("@Cd_BandeiraCartao").Value = CdBandeiraCartao
        comando.Parameters("@Cd_FechamentoCartao").Value = CdFechamentoCartao
        comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        Try
            comando.ExecuteNonQuery()
Catch ex As SqlException
            Dim msg As String = ParaString.MergeSqlEParametro(comando, ex)
            Throw New ExecuteSqlException(msg, ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

''' <summary>
''' Verifica a existência de um determinado FechamentoCartaoBandeira.
''' </summary>
''' <returns>Valor 'True' se o objeto é existente, e valor 'False' se o objeto não é encontrado.</returns>
Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdBandeiraCartao As Integer, ByRef CdFechamentoCartao As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IFechamentoCartaoBandeiraDAL._existe

	    ' The existence query follows the same rule as _consultar: its text and the parameters
	    ' bound below must agree on which codes are nonzero.
	    Dim SQL As String = FechamentoCartaoBandeiraDALSQL._existeSQLSelect(CdBandeiraCartao, CdFechamentoCartao, CdPessoaUsuaria)
        Dim comando As New SqlCommand(SQL, BDados.Conexao)

        If CdBandeiraCartao <> Nothing Then
           With comando
               .Parameters.Add("@CdBandeiraCartao", SqlDbType.Int)
               .Parameters("@CdBandeiraCartao").Value = CdBandeiraCartao
           End With
        End If
        If CdFechamentoCartao <> Nothing Then
           With comando
               .Parameters.Add("@CdFechamentoCartao", SqlDbType.Int)
               .Parameters("@CdFechamentoCartao").Value = CdFechamentoCartao
           End With
        End If
        If CdPessoaUsuaria <> Nothing Then
           With comando
               .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
               .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
           End With
        End If

        Try
            ' The scalar is converted to String by VB's implicit conversion. For example, a first
            ' cell of 1 becomes "1". When no row comes back, ExecuteScalar returns Nothing.
            Dim IcRetorno As String = comando.ExecuteScalar
            ' VB string comparison treats Nothing as equal to String.Empty. So "no row" gives
            ' False, and any non-empty first cell gives True.
            If IcRetorno <> String.Empty Then Return True Else Return False
        Catch ex As SqlException
            Dim msg As String = ParaString.MergeSqlEParametro(comando, ex)
            Throw New ExecuteSqlException(msg, ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

''' <summary>
''' Consulta o próximo identificador disponível.
''' </summary>
''' <returns>Valor inteiro e não negativo.</returns>
Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IFechamentoCartaoBandeiraDAL._consultarIdentificador

	    ' This query takes no parameters, so the next identifier is worked out over the whole
	    ' table by the SQL itself.
	    Dim SQL As String = FechamentoCartaoBandeiraDALSQL._consultarSQLSelectIdentificador()
        Dim comando As New SqlCommand(SQL, BDados.Conexao)

        Try
            ' The scalar is converted to Integer implicitly, so a numeric result such as 42 comes
            ' back as 42.
            Return comando.ExecuteScalar
        Catch ex As SqlException
            Dim msg As String = ParaString.MergeSqlEParametro(comando, ex)
            Throw New ExecuteSqlException(msg, ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

''' <summary>
''' Consulta a próxima ordem de valor disponível.
''' </summary>
''' <returns>Valor inteiro e não negativo.</returns>
Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdBandeiraCartao As Integer, ByRef CdFechamentoCartao As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements IFechamentoCartaoBandeiraDAL._obterNoCheckSum

	    ' Binds its parameters the same way as _consultar, where a zero code leaves out its
	    ' parameter.
	    Dim SQL As String = FechamentoCartaoBandeiraDALSQL._obterNoCheckSumSQLSelect(CdBandeiraCartao, CdFechamentoCartao, CdPessoaUsuaria)
        Dim comando As New SqlCommand(SQL, BDados.Conexao)

        If CdBandeiraCartao <> Nothing Then
           With comando
               .Parameters.Add("@CdBandeiraCartao", SqlDbType.Int)
               .Parameters("@CdBandeiraCartao").Value = CdBandeiraCartao
           End With
        End If
        If CdFechamentoCartao <> Nothing Then
           With comando
               .Parameters.Add("@CdFechamentoCartao", SqlDbType.Int)
               .Parameters("@CdFechamentoCartao").Value = CdFechamentoCartao
           End With
        End If
        If CdPessoaUsuaria <> Nothing Then
           With comando
               .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
               .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
           End With
        End If

        Try
            ' The query runs twice: once to test for NULL and again to get the value that is
            ' returned. A NULL result returns 0, and a result of 12 returns the 12 read by the
            ' second run. With no rows, Nothing converts to 0.
            If IsDBNull(comando.ExecuteScalar) Then Return 0 Else Return comando.ExecuteScalar
        Catch ex As SqlException
            Dim msg As String = ParaString.MergeSqlEParametro(comando, ex)
            Throw New ExecuteSqlException(msg, ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

''' <summary>
''' Atualiza Recebível no Cartão de acordo com a parcela do fechamento da Bandeira do Cartão.
''' </summary>
Private Function _recebivelCartaoAtualizarDeParcelaFechamentoCartaoBandeira(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByRef DsAviso As String) As Boolean Implements IFechamentoCartaoBandeiraDAL._recebivelCartaoAtualizarDeParcelaFechamentoCartaoBandeira
    
        ' The procedure is called by name, so renaming it on the server breaks this call. The
        ' other four procedure methods below follow the same contract.
        Dim comando As New SqlCommand("RecebivelCartao_AtualizarDeParcelaFechamentoCartaoBandeira", BDados.Conexao)

        With comando
            ' No CommandTimeout is set here, so SqlCommand's default of 30 seconds applies.
            .CommandType = CommandType.StoredProcedure
            ' The user code is the only input. @No_Retorno, @Ds_Erro and @Ds_Aviso are outputs the
            ' procedure fills in to report its outcome.
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int).Direction = ParameterDirection.Input
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@No_Retorno", SqlDbType.Int).Direction = ParameterDirection.Output
            ' The size of 300 caps how many characters of each output message are returned.
            .Parameters.Add("@Ds_Erro", SqlDbType.VarChar, 300).Direction = ParameterDirection.Output
            .Parameters.Add("@Ds_Aviso", SqlDbType.VarChar, 300).Direction = ParameterDirection.Output
        End With

        Try
            ' ExecuteScalar is used only to run the procedure, and its result is ignored. Output
            ' parameters can be read once the call has finished.
            comando.ExecuteScalar()
            ' The warning is written to the ByRef argument before the error check, so the caller
            ' receives it even when the next line throws.
            DsAviso = comando.Parameters("@Ds_Aviso").Value
            ' A positive return code becomes a plain Exception carrying @Ds_Erro. For example, 0
            ' continues to True, and 1 throws. The second Catch rethrows it, so callers get an
            ' Exception, not an ExecuteSqlException.
            If comando.Parameters("@No_Retorno").Value > 0 Then Throw New Exception(comando.Parameters("@Ds_Erro").Value.ToString)
            ' Every path that does not throw returns True, so failure is reported only through
            ' exceptions.
            Return True
        Catch ex As SqlException
            Dim msg As String = ParaString.MergeSqlEParametro(comando, ex)
            Throw New ExecuteSqlException(msg, ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

''' <summary>
''' Atualiza Recebível no Cartão de acordo com o Resumo Eletrônico do Cartão EDI.
''' </summary>
Private Function _recebivelCartaoAtualizarDeResumoEletronicoCartaoEDI(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByRef DsAviso As String) As Boolean Implements IFechamentoCartaoBandeiraDAL._recebivelCartaoAtualizarDeResumoEletronicoCartaoEDI
    
        ' Follows the same contract as _recebivelCartaoAtualizarDeParcelaFechamentoCartaoBandeira,
        ' with a different procedure. The warning is set first, a positive @No_Retorno throws
        ' @Ds_Erro, and otherwise it returns True.
        Dim comando As New SqlCommand("RecebivelCartao_AtualizarDeResumoEletronicoCartaoEDI", BDados.Conexao)

        With comando
            .CommandType = CommandType.StoredProcedure
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int).Direction = ParameterDirection.Input
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@No_Retorno", SqlDbType.Int).Direction = ParameterDirection.Output
            .Parameters.Add("@Ds_Erro", SqlDbType.VarChar, 300).Direction = ParameterDirection.Output
            .Parameters.Add("@Ds_Aviso", SqlDbType.VarChar, 300).Direction = ParameterDirection.Output
        End With

        Try
            ' The outputs are read only after this call completes. Reading them before execution
            ' would give no procedure values.
            comando.ExecuteScalar()
            DsAviso = comando.Parameters("@Ds_Aviso").Value
            If comando.Parameters("@No_Retorno").Value > 0 Then Throw New Exception(comando.Parameters("@Ds_Erro").Value.ToString)
            Return True
        Catch ex As SqlException
            Dim msg As String = ParaString.MergeSqlEParametro(comando, ex)
            Throw New ExecuteSqlException(msg, ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

''' <summary>
''' Atualiza Recebível no Cartão de acordo com a parcela do fechamento da Bandeira do Cartão.
''' </summary>
Private Function _baixaRecebivelCartaoAtualizarDeParcelaFechamentoCartaoBandeira(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByRef DsAviso As String) As Boolean Implements IFechamentoCartaoBandeiraDAL._baixaRecebivelCartaoAtualizarDeParcelaFechamentoCartaoBandeira
    
        ' Runs the stored procedure with this name, using the same input, outputs and error
        ' handling as the other procedure methods.
        Dim comando As New SqlCommand("BaixaRecebivelCartao_AtualizarDeParcelaFechamentoCartaoBandeira", BDados.Conexao)

        With comando
            .CommandType = CommandType.StoredProcedure
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int).Direction = ParameterDirection.Input
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@No_Retorno", SqlDbType.Int).Direction = ParameterDirection.Output
            .Parameters.Add("@Ds_Erro", SqlDbType.VarChar, 300).Direction = ParameterDirection.Output
            .Parameters.Add("@Ds_Aviso", SqlDbType.VarChar, 300).Direction = ParameterDirection.Output
        End With

        Try
            comando.ExecuteScalar()
            DsAviso = comando.Parameters("@Ds_Aviso").Value
            ' A positive @No_Retorno ends the call with @Ds_Erro as the message, after DsAviso has
            ' already been set.
            If comando.Parameters("@No_Retorno").Value > 0 Then Throw New Exception(comando.Parameters("@Ds_Erro").Value.ToString)
            Return True
        Catch ex As SqlException
            Dim msg As String = ParaString.MergeSqlEParametro(comando, ex)
            Throw New ExecuteSqlException(msg, ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

''' <summary>
''' Atualiza Recebível no Cartão de acordo com o Resumo Eletrônico do Cartão EDI.
''' </summary>
Private Function _baixaRecebivelCartaoAtualizarDeResumoEletronicoCartaoEDI(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByRef DsAviso As String) As Boolean Implements IFechamentoCartaoBandeiraDAL._baixaRecebivelCartaoAtualizarDeResumoEletronicoCartaoEDI
    
        ' Runs the stored procedure with this name, using the same parameter set and the same
        ' return-code check.
        Dim comando As New SqlCommand("BaixaRecebivelCartao_AtualizarDeResumoEletronicoCartaoEDI", BDados.Conexao)

        With comando
            .CommandType = CommandType.StoredProcedure
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int).Direction = ParameterDirection.Input
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@No_Retorno", SqlDbType.Int).Direction = ParameterDirection.Output
            .Parameters.Add("@Ds_Erro", SqlDbType.VarChar, 300).Direction = ParameterDirection.Output
            .Parameters.Add("@Ds_Aviso", SqlDbType.VarChar, 300).Direction = ParameterDirection.Output
        End With

        Try
            comando.ExecuteScalar()
            DsAviso = comando.Parameters("@Ds_Aviso").Value
            ' A positive code throws. Zero or a negative value falls through to return True.
            If comando.Parameters("@No_Retorno").Value > 0 Then Throw New Exception(comando.Parameters("@Ds_Erro").Value.ToString)
            Return True
        Catch ex As SqlException
            Dim msg As String = ParaString.MergeSqlEParametro(comando, ex)
            Throw New ExecuteSqlException(msg, ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

''' <summary>
''' Atualiza Movimento Diário de Recebível no Cartão.
''' </summary>
Private Function _movimentoDiarioRecebivelCartaoAtualizar(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByRef DsAviso As String) As Boolean Implements IFechamentoCartaoBandeiraDAL._movimentoDiarioRecebivelCartaoAtualizar
    
        ' Uses the same output contract as the other procedure calls, but with a much longer
        ' timeout.
        Dim comando As New SqlCommand("MovimentoDiarioRecebivelCartao_Atualizar", BDados.Conexao)

        With comando
            .CommandType = CommandType.StoredProcedure
            ' CommandTimeout is measured in seconds, so 20000 allows about 5.6 hours (20000 /
            ' 3600) before the client gives up, compared with the default of 30 seconds.
            .CommandTimeout = 20000
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int).Direction = ParameterDirection.Input
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@No_Retorno", SqlDbType.Int).Direction = ParameterDirection.Output
            .Parameters.Add("@Ds_Erro", SqlDbType.VarChar, 300).Direction = ParameterDirection.Output
            .Parameters.Add("@Ds_Aviso", SqlDbType.VarChar, 300).Direction = ParameterDirection.Output
        End With

        Try
            comando.ExecuteScalar()
            DsAviso = comando.Parameters("@Ds_Aviso").Value
            ' As in the other procedure methods, a positive return code becomes an Exception
            ' carrying @Ds_Erro.
            If comando.Parameters("@No_Retorno").Value > 0 Then Throw New Exception(comando.Parameters("@Ds_Erro").Value.ToString)
            Return True
        Catch ex As SqlException
            Dim msg As String = ParaString.MergeSqlEParametro(comando, ex)
            Throw New ExecuteSqlException(msg, ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

''' <summary>
''' Informa todos os FechamentoCartaoBandeira de acordo com os dados informados.
''' </summary>
''' <returns>DbDataReader com os objetos FechamentoCartaoBandeira preenchidos.</returns>
Private Function _consultarFechamentoCartaoBandeira(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFechamentoCartao As Integer) As Common.DbDataReader Implements IFechamentoCartaoBandeiraDAL._consultarFechamentoCartaoBandeira

        ' Unlike _consultar, the SQL text here does not depend on the arguments. Any placeholder
        ' it uses must therefore be bound, and a zero code below leaves its parameter out.
        Dim SQL As String = FechamentoCartaoBandeiraDALSQL._consultarFechamentoCartaoBandeiraSQL()
        Dim comando As New SqlCommand(SQL, BDados.Conexao)

        ' A CdFechamentoCartao of 0 is treated as absent, so @CdFechamentoCartao is not added.
        If CdFechamentoCartao <> Nothing Then
            With comando
                .Parameters.Add("@CdFechamentoCartao", SqlDbType.Int)
                .Parameters("@CdFechamentoCartao").Value = CdFechamentoCartao
            End With
        End If

        ' A CdPessoaUsuaria of 0 leaves @CdPessoaUsuaria unbound in the same way.
        If CdPessoaUsuaria <> Nothing Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' Returns an open reader that the caller must close before reusing the connection.
            Return comando.ExecuteReader
        Catch ex As SqlException
            Dim msg As String = ParaString.MergeSqlEParametro(comando, ex)
            Throw New ExecuteSqlException(msg, ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region " Comandos do banco de dados "
    ''' <summary>
    ''' Declares the insert parameters with no values, so callers must set every one before
    ''' executing. The fourth argument names a source column that a DataAdapter would use, but the
    ''' shown code sets values by hand.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim SQL As String = FechamentoCartaoBandeiraDALSQL._consultarSQLInsert

        Dim comando As New SqlCommand(SQL, conexao)

        ' For fixed-size types such as Int and Bit, SqlClient ignores the size argument. The 10
        ' and 6 here have no effect on what is sent.
        comando.Parameters.Add("@Cd_BandeiraCartao", SqlDbType.Int, 10, "Cd_BandeiraCartao")
        comando.Parameters.Add("@Cd_FechamentoCartao", SqlDbType.Int, 10, "Cd_FechamentoCartao")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        ' No precision or scale is set, so SqlClient infers them from each decimal value assigned.
        comando.Parameters.Add("@Vl_Venda", SqlDbType.Decimal, 15, "Vl_Venda")

        Return comando

    End Function

    ''' <summary>
    ''' Declares the same five parameters as the insert builder, with matching names, so _alterar
    ''' can fill them in exactly as _incluir does.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim SQL As String = FechamentoCartaoBandeiraDALSQL._consultarSQLUpdate

        Dim comando As New SqlCommand(SQL, conexao)

        comando.Parameters.Add("@Cd_BandeiraCartao", SqlDbType.Int, 10, "Cd_BandeiraCartao")
        comando.Parameters.Add("@Cd_FechamentoCartao", SqlDbType.Int, 10, "Cd_FechamentoCartao")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@Vl_Venda", SqlDbType.Decimal, 15, "Vl_Venda")

        Return comando

    End Function

    ''' <summary>
    ''' Declares only the three code parameters for the delete SQL, and _excluir assigns their
    ''' values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdBandeiraCartao As Integer, ByRef CdFechamentoCartao As Integer, ByRef CdPessoaUsuaria As Integer) As Common.DbCommand

        Dim SQL As String = FechamentoCartaoBandeiraDALSQL._consultarSQLDelete

        Dim comando As New SqlCommand(SQL, conexao)

        comando.Parameters.Add("@Cd_BandeiraCartao", SqlDbType.Int, 10, "Cd_BandeiraCartao")
        comando.Parameters.Add("@Cd_FechamentoCartao", SqlDbType.Int, 10, "Cd_FechamentoCartao")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        Return comando

    End Function
#End Region

End Class
