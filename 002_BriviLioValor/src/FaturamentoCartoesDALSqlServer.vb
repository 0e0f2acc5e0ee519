' Provides SQL Server data access for card-billing rows keyed by the pair CdContaAReceber and
' CdPessoaUsuaria, implementing IFaturamentoCartoesDAL. Each method takes its SQL text from
' FaturamentoCartoesDALSQL, builds a SqlCommand on BDados.Conexao, binds key and field values, and
' runs it as a reader, a scalar or a non-query. Write methods get their parameter lists from
' private builders in the "Consultar Comandos" region and then fill in the values. SQL Server
' errors are rethrown as ExecuteSqlException, whose text comes from ParaString.MergeSqlEParametro
' over the command and the error, with the original kept as inner exception.
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.SqlClient


Public Class FaturamentoCartoesDALSqlServer
Implements IFaturamentoCartoesDAL

#Region "SELECT"
    ''' <summary>
    ''' Returns an open reader over the rows chosen by the optional keys; a key left at 0 counts as
    ''' absent and gets no parameter. The caller owns the reader and must close it, and since it
    ''' runs on the shared BDados.Conexao, another reader on that connection can fail while this one
    ''' is open unless the connection allows multiple active result sets.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, _
      Optional CdContaAReceber As Integer = 0, _
      Optional CdPessoaUsuaria As Integer = 0) As System.Data.Common.DbDataReader Implements IFaturamentoCartoesDAL._consultar

        ' The builder gets the same two values used below to decide which parameters exist, so its
        ' text must name @CdContaAReceber only when that key is nonzero, and likewise
        ' @CdPessoaUsuaria; a placeholder with no bound parameter makes SQL Server reject the
        ' statement. Example: keys (15, 0) bind only @CdContaAReceber = 15.
        Dim strSQL As String = FaturamentoCartoesDALSQL._consultarSQLSelect(CdContaAReceber, CdPessoaUsuaria)

        Dim comando As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        If CdContaAReceber <> 0 Then
            With comando
                .Parameters.Add("@CdContaAReceber", SqlDbType.Int)
                .Parameters("@CdContaAReceber").Value = CdContaAReceber
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Return comando.ExecuteReader()

        Catch ex As SqlException
            ' The message carries the command's parameters alongside the SQL error, so the failing
            ' key values show up in the log, while the SqlException stays reachable as inner
            ' exception.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try

    End Function


    ''' <summary>
    ''' Obter o registro do Cadastro de FaturamentoCartoes
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, _
                ByRef CdContaAReceber As Integer, _
                ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader Implements IFaturamentoCartoesDAL._obter

        ' Same parameter rule as _consultar: a zero key binds nothing, so the text from
        ' _obterSQLSelect must leave that placeholder out for the statement to run. The keys are
        ' ByRef but are only read here.
        Dim strSQL As String = FaturamentoCartoesDALSQL._obterSQLSelect(CdContaAReceber, CdPessoaUsuaria)
        Dim comando As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        If CdContaAReceber <> 0 Then
            With comando
                .Parameters.Add("@CdContaAReceber", SqlDbType.Int)
                .Parameters("@CdContaAReceber").Value = CdContaAReceber
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Return comando.ExecuteReader()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try

    End Function


#End Region

#Region "INSERT"
    Private Sub _incluir(ByRef BDados As BancoDeDados, _
     ByRef FaturamentoCartoesBO As FaturamentoCartoesBO) Implements IFaturamentoCartoesDAL._incluir

        Dim comando As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With FaturamentoCartoesBO

            ' Zero is written as SQL NULL rather than 0 for both keys and NoDespesa; an object
            ' with CdContaAReceber 0 therefore stores NULL in Cd_ContaAReceber.
            If .CdContaAReceber <> 0 Then
                comando.Parameters("@Cd_ContaAReceber").Value = .CdContaAReceber
            Else
                comando.Parameters("@Cd_ContaAReceber").Value = DBNull.Value
            End If
            If .CdPessoaUsuaria <> 0 Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If
            ' Unlike the numeric fields, the flag goes to NULL only when the property itself holds
            ' DBNull; any other value, False included, is sent as is.
            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If
            If .NoDespesa <> 0 Then
                comando.Parameters("@No_Despesa").Value = .NoDespesa
            Else
                comando.Parameters("@No_Despesa").Value = DBNull.Value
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
#End Region

#Region "UPDATE"
    ''' <summary>
    ''' Uses the same zero-to-NULL mapping as _incluir; the UPDATE text from _consultarSQLUpdate
    ''' decides which parameters locate the row and which are written, so a zero key becomes NULL in
    ''' whichever role that text gives it.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, _
                 ByRef FaturamentoCartoesBO As FaturamentoCartoesBO) Implements IFaturamentoCartoesDAL._alterar

        Dim comando As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With FaturamentoCartoesBO

            If .CdContaAReceber <> 0 Then
                comando.Parameters("@Cd_ContaAReceber").Value = .CdContaAReceber
            Else
                comando.Parameters("@Cd_ContaAReceber").Value = DBNull.Value
            End If
            If .CdPessoaUsuaria <> 0 Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If
            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If
            If .NoDespesa <> 0 Then
                comando.Parameters("@No_Despesa").Value = .NoDespesa
            Else
                comando.Parameters("@No_Despesa").Value = DBNull.Value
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
#End Region

#Region "DELETE"
    ''' <summary>
    ''' Deletes by the key pair. Unlike inserts and updates, the keys are bound as given with no
    ''' zero-to-NULL step, so a 0 key is sent as the number 0.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, _
                ByRef CdContaAReceber As Integer, _
                ByRef CdPessoaUsuaria As Integer) Implements IFaturamentoCartoesDAL._excluir

        Dim comando As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdContaAReceber, CdPessoaUsuaria)

        comando.Parameters("@Cd_ContaAReceber").Value = CdContaAReceber
        comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        Try
            comando.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try
    End Sub
#End Region

#Region "EXISTE"
    ''' <summary>
    ''' Reports whether the query from _existeSQLSelect yields a non-empty value, binding keys with
    ''' the same nonzero rule as _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados,
                    ByRef CdContaAReceber As Integer, _
                    ByRef CdPessoaUsuaria As Integer) As Boolean Implements IFaturamentoCartoesDAL._existe

        Dim strSQL As String
        strSQL = FaturamentoCartoesDALSQL._existeSQLSelect(CdContaAReceber, CdPessoaUsuaria)
        Dim comando As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        If CdContaAReceber <> 0 Then
            With comando
                .Parameters.Add("@CdContaAReceber", SqlDbType.Int)
                .Parameters("@CdContaAReceber").Value = CdContaAReceber
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' ExecuteScalar returns Object, converted here to String by late binding, so the test
            ' below works on text. With no row the result is Nothing, and VB string comparison
            ' treats Nothing as equal to String.Empty.
            Dim ret As String = comando.ExecuteScalar()
            ' Example: a scalar of 7 becomes "7" and gives True; no row gives Nothing, equal to
            ' String.Empty, hence False; an empty string in the first column also gives False.
            If ret <> String.Empty Then Return True
            Return False

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Reads one scalar from _consultarSQLSelectIdentificador, with no parameters, and converts it
    ''' implicitly to Integer on return; a Nothing result from an empty result set converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IFaturamentoCartoesDAL._consultarIdentificador

        Dim strSQL As String
        strSQL = FaturamentoCartoesDALSQL._consultarSQLSelectIdentificador
        Dim comando As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        Try
            Return comando.ExecuteScalar()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try

    End Function

#End Region

#Region "CHECKSUM"
    ''' <summary>
    ''' Returns the stored checksum for the key pair, leaving zero keys unbound as in _consultar,
    ''' and 0 when the value is NULL.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                     ByRef CdContaAReceber As Integer, _
                    ByRef CdPessoaUsuaria As Integer) As Integer Implements IFaturamentoCartoesDAL._obterNoCheckSum

        Dim strSQL As String = FaturamentoCartoesDALSQL._obterNoCheckSumSQLSelect(CdContaAReceber, _
                                                           CdPessoaUsuaria)
        Dim comando As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        If CdContaAReceber <> 0 Then
            With comando
                .Parameters.Add("@CdContaAReceber", SqlDbType.Int)
                .Parameters("@CdContaAReceber").Value = CdContaAReceber
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try

            ' The query runs twice: once here to test for DBNull and again in the other branch to
            ' fetch the value, so the number returned comes from the second run. With no row,
            ' ExecuteScalar yields Nothing, which is not DBNull, and the second run's Nothing
            ' converts to 0.
            If IsDBNull(comando.ExecuteScalar) Then
                Return 0
            Else
                Return comando.ExecuteScalar
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Recomputes the checksum of one row, binding only the two keys from the business object; zero
    ''' keys go as NULL, matching _incluir and _alterar.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
                                                    ByRef FaturamentoCartoesBO As FaturamentoCartoesBO) Implements IFaturamentoCartoesDAL._atualizarCheckSumDeRegistroPAF

        Dim comando As System.Data.Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With FaturamentoCartoesBO

            If .CdContaAReceber <> 0 Then
                comando.Parameters("@Cd_ContaAReceber").Value = .CdContaAReceber
            Else
                comando.Parameters("@Cd_ContaAReceber").Value = DBNull.Value
            End If
            If .CdPessoaUsuaria <> 0 Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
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
    ''' Runs the table-level checksum update from _selectUpDateCheckSumDeTabelaPAFSQL, which takes
    ''' no parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IFaturamentoCartoesDAL._atualizarCheckSumDeTabelaPAF

        Dim comando As System.Data.Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            comando.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try


    End Sub


    ''' <summary>
    ''' Returns True only when the validation scalar equals 0; any other number gives False.
    ''' Example: a scalar of 3 yields False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IFaturamentoCartoesDAL._validarCheckSumDeTabelaPAF

        Dim strSQL As String =
         FaturamentoCartoesDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim comando As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)
        Dim _retorno As Boolean = False

        Try
            ' The Object scalar is compared to 0 by late binding, so a numeric result of any
            ' integral column type works here.
            If comando.ExecuteScalar = 0 Then
                _retorno = True
            End If

            Return _retorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Checks one row's checksum: True when the validation scalar equals 0, otherwise False,
    ''' because _retorno starts at the Boolean default False.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                            ByRef FaturamentoCartoesBO As FaturamentoCartoesBO) As Boolean Implements IFaturamentoCartoesDAL._validarCheckSumDeRegistroPAF

        Dim strSQL As String = FaturamentoCartoesDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim comando As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)
        ' Parameters are declared inline rather than through a builder; the source-column argument
        ' only matters when a command is used by a data adapter.
        comando.Parameters.Add("@Cd_ContaAReceber", SqlDbType.Int, 10, "Cd_ContaAReceber")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        ' Zero keys are sent as NULL, as in _atualizarCheckSumDeRegistroPAF, so refresh and
        ' validation see the same key values for a given object.
        With FaturamentoCartoesBO
            If .CdContaAReceber <> 0 Then
                comando.Parameters("@Cd_ContaAReceber").Value = .CdContaAReceber
            Else
                comando.Parameters("@Cd_ContaAReceber").Value = DBNull.Value
            End If
            If .CdPessoaUsuaria <> 0 Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If
        End With

        Dim _retorno As Boolean
        Try
            If comando.ExecuteScalar = 0 Then
                _retorno = True
            End If

            Return _retorno

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try

    End Function

#End Region

#Region "Consultar Comandos"
    ''' <summary>
    ''' Creates the INSERT command with its four parameters declared but no values; _incluir fills
    ''' each one before executing, since a parameter left without a value is not sent and the
    ''' statement would fail.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim strSQL As String
        strSQL = FaturamentoCartoesDALSQL._consultarSQLInsert

        Dim comando As SqlCommand = New SqlCommand(strSQL, conexao)

        comando.Parameters.Add("@Cd_ContaAReceber", SqlDbType.Int, 10, "Cd_ContaAReceber")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@No_Despesa", SqlDbType.Int, 10, "No_Despesa")

        Return comando
    End Function

    ''' <summary>
    ''' Declares the same four parameters as the INSERT builder, so _alterar fills them exactly as
    ''' _incluir does.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim strSQL As String
        strSQL = FaturamentoCartoesDALSQL._consultarSQLUpdate

        Dim comando As SqlCommand = New SqlCommand(strSQL, conexao)

        comando.Parameters.Add("@Cd_ContaAReceber", SqlDbType.Int, 10, "Cd_ContaAReceber")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@No_Despesa", SqlDbType.Int, 10, "No_Despesa")

        Return comando
    End Function


    ''' <summary>
    ''' Declares the two key parameters for the DELETE text; _excluir sets their values after this
    ''' returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdContaAReceber As Integer, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbCommand
        Dim strSQL As String
        strSQL = FaturamentoCartoesDALSQL._consultarSQLDelete

        Dim comando As SqlCommand = New SqlCommand(strSQL, conexao)

        comando.Parameters.Add("@Cd_ContaAReceber", SqlDbType.Int, 10, "Cd_ContaAReceber")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Return comando
    End Function
    ''' <summary>
    ''' Builds the per-row checksum update with the same two key parameters as the delete command,
    ''' filled by _atualizarCheckSumDeRegistroPAF.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim strSQL As String
        strSQL = FaturamentoCartoesDALSQL._selectUpDateCheckSumDeRegistroPAFSQL

        Dim comando As SqlCommand = New SqlCommand(strSQL, conexao)

        comando.Parameters.Add("@Cd_ContaAReceber", SqlDbType.Int, 10, "Cd_ContaAReceber")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Return comando
    End Function
    ''' <summary>
    ''' Returns the table checksum command with no parameters, since its SQL takes none.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim strSQL As String
        strSQL = FaturamentoCartoesDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
        Return New SqlCommand(strSQL, conexao)
    End Function
#End Region

End Class
