' Reads and writes records keyed by the pair CdPessoaUsuaria and CdTipoImposto on SQL Server, with
' checksum upkeep and checks for those records and their table. Every method takes its SQL text
' from ImpostoDALSQL, builds a SqlCommand on BDados.Conexao, binds parameters, and runs it. A
' SqlException becomes an ExecuteSqlException whose message merges the command and its parameters.
' The class holds no state: the caller supplies and opens the connection and owns any reader
' returned. An Int32 equal to Nothing is 0 in VB, so a zero key means "absent" here: filters leave
' that parameter out, and writes send DBNull. _excluir is the one place that sends a zero as is.
Imports System.Data.SqlClient
Imports System.Data.Common
Imports BriviLio.Valor.Comum
''' <summary>
''' Componente de conexão com Banco de dados SqlServer
''' </summary>
Public Class ImpostoDALSqlServer
    Implements IImpostoDAL

#Region "Métodos Públicos"

#Region "Métodos Retornar Conjuto de Registro(DBDataReader)"
    Private Function _consultar(ByRef BDados As BancoDeDados,
                        Optional CdPessoaUsuaria As Int32 = Nothing,
                        Optional CdTipoImposto As Int32 = Nothing) As DbDataReader Implements IImpostoDAL._consultar
        ' Both values go to the SQL builder so that the text it returns names exactly the
        ' parameters that the checks below add. If they disagree, execution fails on an undeclared
        ' or unused parameter.
        Dim strSelect = ImpostoDALSQL._consultarSQLSelect(CdPessoaUsuaria,
                                                          CdTipoImposto)
        Dim comando As New SqlCommand(strSelect, BDados.Conexao)
        ' A zero value adds no parameter, so zero works as "no filter on this column" and cannot
        ' be searched for as a real key.
        If CdPessoaUsuaria <> Nothing Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdTipoImposto <> Nothing Then
            With comando
                .Parameters.Add("@CdTipoImposto", SqlDbType.Int)
                .Parameters("@CdTipoImposto").Value = CdTipoImposto
            End With
        End If
        Try
            Return comando.ExecuteReader
        Catch ex As SqlClient.SqlException
            ' The SqlException is kept as the inner exception. Its message is merged with the
            ' command text and parameter values, so the failing statement can be seen in logs.
            Throw (New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex))
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

    Private Function _obter(ByRef BDados As BancoDeDados,
                   ByRef CdPessoaUsuaria As Int32,
                   ByRef CdTipoImposto As Int32) As DbDataReader Implements IImpostoDAL._obter
        Dim strSelect = ImpostoDALSQL._obterSQLSelect(CdPessoaUsuaria,
                                                      CdTipoImposto)
        Dim comando As New SqlCommand(strSelect, BDados.Conexao)
        If CdPessoaUsuaria <> Nothing Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdTipoImposto <> Nothing Then
            With comando
                .Parameters.Add("@CdTipoImposto", SqlDbType.Int)
                .Parameters("@CdTipoImposto").Value = CdTipoImposto
            End With
        End If
        Try
            Return comando.ExecuteReader
        Catch ex As SqlClient.SqlException
            Throw (New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex))
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function
#End Region

#Region "Métodos Incluir,Alterar,Excluir"
    Private Sub _incluir(ByRef BDados As BancoDeDados,
                ByRef ImpostoBO As ImpostoBO) Implements IImpostoDAL._incluir

        ' The command comes back with all five parameters declared and empty. The names used in
        ' the With block must match those declared in _consultarComandoIncluir exactly, or the
        ' name lookup fails before anything runs.
        Dim comando = _consultarComandoIncluir(BDados.Conexao)

        'Validar se a propriedade do objeto de negócio foi preenchida
        With ImpostoBO
            ' A key of 0 is stored as NULL. For example, a CdTipoImposto of 0 sends DBNull, not 0.
            If .CdPessoaUsuaria <> Nothing Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' CdReceitaParaFisco is a reference value, so Nothing, rather than zero, is what
            ' selects DBNull here.
            If .CdReceitaParaFisco IsNot Nothing Then
                comando.Parameters("@Cd_ReceitaParaFisco").Value = .CdReceitaParaFisco
            Else
                comando.Parameters("@Cd_ReceitaParaFisco").Value = Convert.DBNull
            End If
            If .CdTipoImposto <> Nothing Then
                comando.Parameters("@Cd_TipoImposto").Value = .CdTipoImposto
            Else
                comando.Parameters("@Cd_TipoImposto").Value = Convert.DBNull
            End If
            ' Only a property that holds DBNull.Value takes the Else branch. Any other value,
            ' Nothing included, is assigned to the parameter as it is.
            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoDiaVencimento) Then
                comando.Parameters("@No_DiaVencimento").Value = .NoDiaVencimento
            Else
                comando.Parameters("@No_DiaVencimento").Value = Convert.DBNull
            End If
        End With
        Try
            ' The affected-row count is discarded, so a statement that inserts nothing is not
            ' reported to the caller.
            comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw (New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex))
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub

    ''' <summary>
    ''' Binds the five values exactly as _incluir does, including the zero and Nothing to DBNull
    ''' rules, but runs the update text. Which row changes depends on how that text uses the two key
    ''' parameters.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados,
                ByRef ImpostoBO As ImpostoBO) Implements IImpostoDAL._alterar

        ' The parameter set declared here is identical to the insert command's, so the With block
        ' below must stay in step with _consultarComandoAtualizar.
        Dim comando = _consultarComandoAtualizar(BDados.Conexao)

        'Validar se a propriedade do objeto de negócio foi preenchida
        With ImpostoBO
            If .CdPessoaUsuaria <> Nothing Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdReceitaParaFisco IsNot Nothing Then
                comando.Parameters("@Cd_ReceitaParaFisco").Value = .CdReceitaParaFisco
            Else
                comando.Parameters("@Cd_ReceitaParaFisco").Value = Convert.DBNull
            End If
            If .CdTipoImposto <> Nothing Then
                comando.Parameters("@Cd_TipoImposto").Value = .CdTipoImposto
            Else
                comando.Parameters("@Cd_TipoImposto").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoDiaVencimento) Then
                comando.Parameters("@No_DiaVencimento").Value = .NoDiaVencimento
            Else
                comando.Parameters("@No_DiaVencimento").Value = Convert.DBNull
            End If
        End With
        Try
            ' The row count is ignored, so updating a key that does not exist raises no error.
            comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw (New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex))
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by the key pair. The keys are passed to _consultarComandoExcluir, but only the two
    ''' assignments below put values on the command.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados,
                ByRef CdPessoaUsuaria As Int32,
                ByRef CdTipoImposto As Int32) Implements IImpostoDAL._excluir

        Dim comando = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdTipoImposto)
        ' Unlike the insert and update methods, a zero key is sent as 0 here, not as DBNull.
        comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        comando.Parameters("@Cd_TipoImposto").Value = CdTipoImposto
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw (New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex))
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub
#End Region
#End Region

#Region "Métodos Valor Resultante(Primitivo)"
    ''' <summary>
    ''' Binds the keys with the zero-omission rule of _consultar and reports whether the query's
    ''' scalar has any text.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados,
                    ByRef CdPessoaUsuaria As Int32,
                    ByRef CdTipoImposto As Int32) As Boolean Implements IImpostoDAL._existe

        Dim strSelect = ImpostoDALSQL._existeSQLSelect(CdPessoaUsuaria,
                                                       CdTipoImposto)
        Dim comando As New SqlCommand(strSelect, BDados.Conexao)
        If CdPessoaUsuaria <> Nothing Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdTipoImposto <> Nothing Then
            With comando
                .Parameters.Add("@CdTipoImposto", SqlDbType.Int)
                .Parameters("@CdTipoImposto").Value = CdTipoImposto
            End With
        End If
        Try
            ' ExecuteScalar yields Nothing when no row comes back, and the implicit conversion to
            ' String keeps it as Nothing.
            Dim res As String = comando.ExecuteScalar()
            ' VB string comparison treats Nothing as equal to String.Empty, so no row gives False.
            ' Any non-empty text gives True, including "0" from a numeric 0.
            If res <> String.Empty Then
                Return True
            End If
            Return False
        Catch ex As SqlClient.SqlException
            Throw (New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex))
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs a parameterless query and converts its scalar to Int32 implicitly. A query that returns
    ''' no row yields Nothing, which converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements IImpostoDAL._consultarIdentificador
        Dim strSelect = ImpostoDALSQL._consultarSQLSelectIdentificador()
        Dim comando As New SqlCommand(strSelect, BDados.Conexao)
        Try
            Return comando.ExecuteScalar
        Catch ex As SqlClient.SqlException
            Throw (New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex))
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored checksum for one key pair, binding keys with the zero-omission rule.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                    ByRef CdPessoaUsuaria As Int32,
                    ByRef CdTipoImposto As Int32) As Integer Implements IImpostoDAL._obterNoCheckSum
        Dim strSelect = ImpostoDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria,
                                                                CdTipoImposto)
        Dim comando As New SqlCommand(strSelect, BDados.Conexao)
        If CdPessoaUsuaria <> Nothing Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdTipoImposto <> Nothing Then
            With comando
                .Parameters.Add("@CdTipoImposto", SqlDbType.Int)
                .Parameters("@CdTipoImposto").Value = CdTipoImposto
            End With
        End If
        Try
            Dim Resultado = comando.ExecuteScalar
            ' A NULL column value returns Nothing, which is 0 for Integer. A missing row also ends
            ' at 0 through CInt(Nothing), so a 0 result cannot be told apart from a real zero
            ' checksum.
            If IsDBNull(Resultado) Then
                Return Nothing
            Else
                ' The value returned comes from a second ExecuteScalar call rather than from
                ' Resultado, so the query runs twice on this path.
                Return CInt(comando.ExecuteScalar)
            End If
        Catch ex As SqlClient.SqlException
            Throw (New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex))
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Métodos DevExpress.PAF"
    ''' <param name="BDados">Objeto de Banco de Dados</param>
    ''' <param name="ImpostoBO">Objeto de negócio Imposto</param>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                ByRef ImpostoBO As ImpostoBO) Implements IImpostoDAL._atualizarCheckSumDeRegistroPAF

        ' The command arrives with two declared, empty key parameters. A zero key is bound as
        ' DBNull before the checksum update runs.
        Dim comando = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        'Validar se a propriedade do objeto de negócio foi preenchida
        With ImpostoBO
            If .CdPessoaUsuaria <> Nothing Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdTipoImposto <> Nothing Then
                comando.Parameters("@Cd_TipoImposto").Value = .CdTipoImposto
            Else
                comando.Parameters("@Cd_TipoImposto").Value = Convert.DBNull
            End If
        End With
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw (New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex))
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-wide checksum update, which takes no parameters, and ignores the affected-row
    ''' count.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IImpostoDAL._atualizarCheckSumDeTabelaPAF
        Dim comando = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw (New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex))
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the validation query's scalar equals 0; any other number returns
    ''' False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IImpostoDAL._validarCheckSumDeTabelaPAF

        Dim strSelect As String = ImpostoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim comando As New SqlCommand(strSelect, BDados.Conexao)
        ' Assigning Nothing to a Boolean gives False, so False stays the result unless the
        ' comparison below succeeds.
        Dim Resultado As Boolean = Nothing
        Try
            ' The Object scalar is compared to 0 late-bound. For example, a scalar of 0 gives True
            ' and a scalar of 2 leaves False.
            If comando.ExecuteScalar() = 0 Then
                Resultado = True
            End If
            Return Resultado
        Catch ex As SqlClient.SqlException
            Throw (New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex))
        Catch ex As Exception
            Throw (ex)
        End Try

    End Function

    ''' <summary>
    ''' Builds its command inline rather than through a factory method. A zero key is bound as
    ''' DBNull, and the result rule is the same as the table check: a scalar of 0 means True.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                            ByRef ImpostoBO As ImpostoBO) As Boolean Implements IImpostoDAL._validarCheckSumDeRegistroPAF

        Dim strSelect As String = ImpostoDALSQL._selectValidarCheckSumDeRegistroPAFSQL
        Dim comando As New SqlCommand(strSelect, BDados.Conexao)
        ' The size argument and source column name only matter to DataAdapter mapping; the value
        ' is set explicitly below.
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_TipoImposto", SqlDbType.Int, 10, "Cd_TipoImposto")

        'Validar se a propriedade do objeto de negócio foi preenchida
        Dim Resultado As Boolean
        With ImpostoBO
            If .CdPessoaUsuaria <> Nothing Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdTipoImposto <> Nothing Then
                comando.Parameters("@Cd_TipoImposto").Value = .CdTipoImposto
            Else
                comando.Parameters("@Cd_TipoImposto").Value = Convert.DBNull
            End If
        End With

        Try
            ' A scalar of 0 sets True. Any other number returns the default False of Resultado.
            If comando.ExecuteScalar() = 0 Then
                Resultado = True
            End If
            Return Resultado
        Catch ex As SqlClient.SqlException
            Throw (New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex))
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

#End Region

#Region "Métodos Comandos"

#Region "Consultar Comandos"
    ''' <summary>
    ''' Returns a command whose five parameters are declared but not yet valued. _incluir fills them
    ''' by these exact names, so adding a column needs changes both here and there.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim strInsert = ImpostoDALSQL._consultarSQLInsert()

        Dim comando As New SqlCommand(strInsert, conexao)

        'Adicionar Proriedades ao Comando da Conexão
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ' With a declared size of 50, at most 50 characters of a longer CdReceitaParaFisco string
        ' are sent.
        comando.Parameters.Add("@Cd_ReceitaParaFisco", SqlDbType.VarChar, 50, "Cd_ReceitaParaFisco")
        comando.Parameters.Add("@Cd_TipoImposto", SqlDbType.Int, 10, "Cd_TipoImposto")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@No_DiaVencimento", SqlDbType.Int, 10, "No_DiaVencimento")
        Return comando
    End Function

    ''' <summary>
    ''' Declares the same five parameters as the insert factory, so the update text from
    ''' ImpostoDALSQL must use these names.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim strUpDate = ImpostoDALSQL._consultarSQLUpdate()
        Dim comando As New SqlCommand(strUpDate, conexao)

        'Adicionar Proriedades ao Comando da Conexão
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_ReceitaParaFisco", SqlDbType.VarChar, 50, "Cd_ReceitaParaFisco")
        comando.Parameters.Add("@Cd_TipoImposto", SqlDbType.Int, 10, "Cd_TipoImposto")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@No_DiaVencimento", SqlDbType.Int, 10, "No_DiaVencimento")

        Return comando
    End Function

    ''' <summary>
    ''' Declares only the two key parameters, with no values. The key arguments are not read here;
    ''' _excluir assigns the values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection,
                                    ByRef CdPessoaUsuaria As Int32,
                    ByRef CdTipoImposto As Int32) As DbCommand
        Dim strDelete = ImpostoDALSQL._consultarSQLDelete()
        Dim comando As New SqlCommand(strDelete, conexao)

        'Adicionar Proriedades ao Comando da Conexão
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_TipoImposto", SqlDbType.Int, 10, "Cd_TipoImposto")
        Return comando
    End Function

#End Region

#Region "Métodos DevExpress.PAF"
    ''' <summary>
    ''' Its text comes from ImpostoDALSQL's per-record checksum update. The two key parameters are
    ''' left unvalued for _atualizarCheckSumDeRegistroPAF to fill.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand

        Dim strSelect As String = ImpostoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        Dim comando As New SqlCommand(strSelect, conexao)

        'Adicionar Proriedades ao Comando da Conexão
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_TipoImposto", SqlDbType.Int, 10, "Cd_TipoImposto")

        Return comando
    End Function

    ''' <summary>
    ''' No parameters are declared, so the table-wide checksum text must not reference any.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim strSelect As String = ImpostoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
        Dim comando As New SqlCommand(strSelect, conexao)
        Return comando
    End Function
#End Region

#End Region

End Class
