' Reads and writes tax-by-expense rows in SQL Server, each identified by five values: CFOP code,
' user person code, expense number, tax situation and ICMS rate. The SQL text always comes from
' TributosDespesaDALSQL. The filtered lookups pass it the key values and then bind a named
' parameter only for each key that is set, so the SQL builder and the binding must agree. Writes
' get a command with a fixed parameter list from the private factory methods at the end, fill it
' from a TributosDespesaBO and run it once. Everything runs on BDados.Conexao, which has to be
' open already, and most methods rewrap SQL errors as ExecuteSqlException.
Imports System.Data.SqlClient
Imports System.Math
Imports System.Data.Common
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Implements ITributosDespesaDAL. Each operation takes the BancoDeDados whose Conexao it runs on
''' and keeps no state of its own between calls.
''' </summary>
Public Class TributosDespesaDALSqlServer

    Implements ITributosDespesaDAL

    ''' <summary>
    ''' Returns an open DbDataReader over rows filtered by any mix of the five key values. The
    ''' caller owns the reader and must close it.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados,
                                Optional ByVal CdCfop As Integer = 0,
                                Optional ByVal CdPessoaUsuaria As Integer = 0,
                                Optional ByVal NoDespesa As Integer = 0,
                                Optional ByVal NoSitTributaria As String = "",
                                Optional ByVal TxIcms As Decimal = 0) As DbDataReader _
        Implements ITributosDespesaDAL._consultar

        ' The SQL text receives the same five values so it can hold a condition only for each
        ' filter in use. The bindings below must mirror that choice, since a placeholder with no
        ' bound parameter makes execution fail.
        Dim cmdSQL As String = TributosDespesaDALSQL._consultarSQLSelect(CdCfop, CdPessoaUsuaria, NoDespesa, NoSitTributaria, TxIcms)

        Dim cmd As New SqlClient.SqlCommand(cmdSQL, BDados.Conexao)
        ' Zero means "no filter" for the integer keys, so a record whose code really is 0 cannot
        ' be selected through this argument.
        If Not CdCfop = 0 Then
            With cmd
                .Parameters.Add("@CdCfop", SqlDbType.Int)
                .Parameters("@CdCfop").Value = CdCfop
            End With
        End If


        If Not CdPessoaUsuaria = 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not NoDespesa = 0 Then
            With cmd
                .Parameters.Add("@NoDespesa", SqlDbType.Int)
                .Parameters("@NoDespesa").Value = NoDespesa
            End With
        End If

        ' Trim makes a situation of only spaces count as absent. A Nothing value would make Trim
        ' throw, so callers pass "" (the default) for no filter.
        If Not NoSitTributaria.Trim = "" Then
            With cmd
                .Parameters.Add("@NoSitTributaria", SqlDbType.VarChar)
                .Parameters("@NoSitTributaria").Value = NoSitTributaria
            End With
        End If

        ' Unlike the integer keys, the rate uses -1 as its "no filter" marker, so with the default
        ' of 0 the @TxIcms parameter is still bound with value 0.
        If Not TxIcms = -1 Then
            With cmd
                .Parameters.Add("@TxIcms", SqlDbType.Decimal)
                .Parameters("@TxIcms").Value = TxIcms
            End With
        End If

        ' SQL errors are rethrown as ExecuteSqlException with a message that
        ' ParaString.MergeSqlEParametro builds from the command and the error, keeping the
        ' original as inner exception. Other exceptions pass on.
        Try
            Return cmd.ExecuteReader
        Catch em As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, em), em)
        Catch ex As Exception
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Gives the same kind of filtered reader as _consultar, but all five values are required
    ''' arguments and the SQL comes from _obterSQLSelect. The same zero, blank and -1 rules decide
    ''' which parameters are bound.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados,
                            ByRef CdCfop As Integer,
                            ByRef CdPessoaUsuaria As Integer,
                            ByRef NoDespesa As Integer,
                            ByRef NoSitTributaria As String,
                            ByRef TxIcms As Decimal) As DbDataReader _
        Implements ITributosDespesaDAL._obter

        Dim cmdSQL As String = TributosDespesaDALSQL._obterSQLSelect(CdCfop, CdPessoaUsuaria, NoDespesa, NoSitTributaria, TxIcms)

        Dim cmd As New SqlClient.SqlCommand(cmdSQL, BDados.Conexao)
        If Not CdCfop = 0 Then
            With cmd
                .Parameters.Add("@CdCfop", SqlDbType.Int)
                .Parameters("@CdCfop").Value = CdCfop
            End With
        End If

        If Not CdPessoaUsuaria = 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not NoDespesa = 0 Then
            With cmd
                .Parameters.Add("@NoDespesa", SqlDbType.Int)
                .Parameters("@NoDespesa").Value = NoDespesa
            End With
        End If

        If Not NoSitTributaria.Trim = "" Then
            With cmd
                .Parameters.Add("@NoSitTributaria", SqlDbType.VarChar)
                .Parameters("@NoSitTributaria").Value = NoSitTributaria
            End With
        End If

        ' For example, TxIcms = 0 binds @TxIcms = 0 here, whereas _existe and _obterNoCheckSum
        ' leave the rate out when it is 0.
        If Not TxIcms = -1 Then
            With cmd
                .Parameters.Add("@TxIcms", SqlDbType.Decimal)
                .Parameters("@TxIcms").Value = TxIcms
            End With
        End If

        Try
            Return cmd.ExecuteReader
        Catch em As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, em), em)
        Catch ex As Exception
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Inserts one row from the business object. The command from _consultarComandoIncluir already
    ''' holds the eight named parameters, and this method only fills their values before running it
    ''' once.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef TributosDespesaBO As TributosDespesaBO) _
        Implements ITributosDespesaDAL._incluir

        With BDados.Conexao
            Dim dbCmd As DbCommand

            ' cria o comando para inserção de registros
            dbCmd = _consultarComandoIncluir(BDados.Conexao)

            ' define os parâmetros do comando
            With TributosDespesaBO

                ' For the key columns, a zero or empty value is written as SQL NULL rather than as
                ' 0 or "". For example, NoDespesa = 0 stores NULL in No_Despesa.
                If Not .CdCfop = 0 Then
                    dbCmd.Parameters("@Cd_Cfop").Value = .CdCfop
                Else
                    dbCmd.Parameters("@Cd_Cfop").Value = DBNull.Value
                End If

                If Not .CdPessoaUsuaria = 0 Then
                    dbCmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    dbCmd.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
                End If

                ' The three non-key values pass through unchanged unless the property already
                ' holds DBNull, so zero amounts are stored as 0, not NULL.
                If Not IsDBNull(.IcSincronizado) Then
                    dbCmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    dbCmd.Parameters("@Ic_Sincronizado").Value = DBNull.Value
                End If

                If Not .NoDespesa = 0 Then
                    dbCmd.Parameters("@No_Despesa").Value = .NoDespesa
                Else
                    dbCmd.Parameters("@No_Despesa").Value = DBNull.Value
                End If

                ' VB's string equality treats Nothing as equal to String.Empty, so both Nothing
                ' and "" become NULL. A string of spaces is stored as it is.
                If Not .NoSitTributaria = String.Empty Then
                    dbCmd.Parameters("@No_SitTributaria").Value = .NoSitTributaria
                Else
                    dbCmd.Parameters("@No_SitTributaria").Value = DBNull.Value
                End If

                ' A rate of 0 is stored as NULL, so after saving a zero rate and a missing rate
                ' look the same.
                If Not .TxIcms = 0 Then
                    dbCmd.Parameters("@Tx_Icms").Value = .TxIcms
                Else
                    dbCmd.Parameters("@Tx_Icms").Value = DBNull.Value
                End If

                If Not IsDBNull(.VlIcms) Then
                    dbCmd.Parameters("@Vl_Icms").Value = .VlIcms
                Else
                    dbCmd.Parameters("@Vl_Icms").Value = DBNull.Value
                End If

                If Not IsDBNull(.VlTotalItem) Then
                    dbCmd.Parameters("@Vl_TotalItem").Value = .VlTotalItem
                Else
                    dbCmd.Parameters("@Vl_TotalItem").Value = DBNull.Value
                End If

            End With

            ' The affected-row count from ExecuteNonQuery is discarded, so an insert that changes
            ' nothing does not raise here.
            Try
                dbCmd.ExecuteNonQuery()
            Catch em As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dbCmd, em), em)
            Catch e As Exception
                Throw e
            End Try

        End With

    End Sub

    ''' <summary>
    ''' Updates with the same value mapping as _incluir, with all eight parameters bound. Which row
    ''' is matched and which columns change is decided by the SQL from _consultarSQLUpdate.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef TributosDespesaBO As TributosDespesaBO) _
        Implements ITributosDespesaDAL._alterar

        With BDados.Conexao
            Dim dbCmd As DbCommand

            ' cria o comando para atualização de registros
            dbCmd = _consultarComandoAtualizar(BDados.Conexao)

            ' define os parâmetros do comando
            With TributosDespesaBO

                If Not .CdCfop = 0 Then
                    dbCmd.Parameters("@Cd_Cfop").Value = .CdCfop
                Else
                    dbCmd.Parameters("@Cd_Cfop").Value = DBNull.Value
                End If

                If Not .CdPessoaUsuaria = 0 Then
                    dbCmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    dbCmd.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
                End If

                If Not IsDBNull(.IcSincronizado) Then
                    dbCmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    dbCmd.Parameters("@Ic_Sincronizado").Value = DBNull.Value
                End If

                If Not .NoDespesa = 0 Then
                    dbCmd.Parameters("@No_Despesa").Value = .NoDespesa
                Else
                    dbCmd.Parameters("@No_Despesa").Value = DBNull.Value
                End If

                If Not .NoSitTributaria = String.Empty Then
                    dbCmd.Parameters("@No_SitTributaria").Value = .NoSitTributaria
                Else
                    dbCmd.Parameters("@No_SitTributaria").Value = DBNull.Value
                End If

                If Not .TxIcms = 0 Then
                    dbCmd.Parameters("@Tx_Icms").Value = .TxIcms
                Else
                    dbCmd.Parameters("@Tx_Icms").Value = DBNull.Value
                End If

                If Not IsDBNull(.VlIcms) Then
                    dbCmd.Parameters("@Vl_Icms").Value = .VlIcms
                Else
                    dbCmd.Parameters("@Vl_Icms").Value = DBNull.Value
                End If

                If Not IsDBNull(.VlTotalItem) Then
                    dbCmd.Parameters("@Vl_TotalItem").Value = .VlTotalItem
                Else
                    dbCmd.Parameters("@Vl_TotalItem").Value = DBNull.Value
                End If

            End With

            ' As with the insert, a count of zero affected rows (no matching record) is not
            ' reported to the caller.
            Try
                dbCmd.ExecuteNonQuery()
            Catch em As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dbCmd, em), em)
            Catch e As Exception
                Throw e
            End Try

        End With

    End Sub

    ''' <summary>
    ''' Deletes by the five key values. The command comes pre-built with typed parameters, and the
    ''' values are set here directly.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados,
                         ByRef CdCfop As Integer,
                         ByRef CdPessoaUsuaria As Integer,
                         ByRef NoDespesa As Integer,
                        ByRef NoSitTributaria As String,
                        ByRef TxIcms As Decimal) _
        Implements ITributosDespesaDAL._excluir

        With BDados.Conexao
            Dim dbCmd As DbCommand

            ' cria o comando para exclusão de registros
            dbCmd = _consultarComandoExcluir(BDados.Conexao, CdCfop, CdPessoaUsuaria, NoDespesa, NoSitTributaria, TxIcms)

            ' Unlike insert and update, no zero-to-NULL mapping is applied, so a 0 or "" key is
            ' sent as that literal value.
            dbCmd.Parameters("@Cd_Cfop").Value = CdCfop
            dbCmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            dbCmd.Parameters("@No_Despesa").Value = NoDespesa
            dbCmd.Parameters("@No_SitTributaria").Value = NoSitTributaria
            dbCmd.Parameters("@Tx_Icms").Value = TxIcms


            Try
                dbCmd.ExecuteNonQuery()
            Catch em As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dbCmd, em), em)
            Catch e As Exception
                Throw e
            End Try

        End With

    End Sub


    ''' <summary>
    ''' Reports whether a record matching the given keys exists, by reading the first column of the
    ''' first row of the _existeSQLSelect result.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados,
                             ByRef CdCfop As Integer,
                             ByRef CdPessoaUsuaria As Integer,
                             ByRef NoDespesa As Integer,
                             ByRef NoSitTributaria As String,
                             ByRef TxIcms As Decimal) As Boolean _
        Implements ITributosDespesaDAL._existe

        ' The builder receives the keys to shape its conditions, and these must match the
        ' parameters bound below.
        Dim cmdSQL As String = TributosDespesaDALSQL._existeSQLSelect(CdCfop, CdPessoaUsuaria, NoDespesa, NoSitTributaria, TxIcms)

        Dim cmd As New SqlClient.SqlCommand(cmdSQL, BDados.Conexao)

        If Not CdCfop = 0 Then
            With cmd
                .Parameters.Add("@CdCfop", SqlDbType.Int)
                .Parameters("@CdCfop").Value = CdCfop
            End With
        End If

        If Not CdPessoaUsuaria = 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not NoDespesa = 0 Then
            With cmd
                .Parameters.Add("@NoDespesa", SqlDbType.Int)
                .Parameters("@NoDespesa").Value = NoDespesa
            End With
        End If

        If Not NoSitTributaria.Trim = "" Then
            With cmd
                .Parameters.Add("@NoSitTributaria", SqlDbType.VarChar)
                .Parameters("@NoSitTributaria").Value = NoSitTributaria
            End With
        End If

        ' Here a rate of 0 means "no filter", unlike the -1 marker used in _consultar and _obter.
        If Not TxIcms = 0 Then
            With cmd
                .Parameters.Add("@TxIcms", SqlDbType.Decimal)
                .Parameters("@TxIcms").Value = TxIcms
            End With
        End If

        Dim _retorno As String

        Try
            ' With no row, ExecuteScalar yields Nothing, and VB's string equality treats that as
            ' String.Empty, so the result is False. Any non-empty first value gives True.
            _retorno = CStr(cmd.ExecuteScalar())

            If Not _retorno = String.Empty Then
                Return True

            Else
                Return False

            End If

        Catch em As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, em), em)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Reads a single integer from _consultarSQLSelectIdentificador. CInt turns an empty result
    ''' (Nothing) into 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer _
        Implements ITributosDespesaDAL._consultarIdentificador

        Dim cmdSQL As String = TributosDespesaDALSQL._consultarSQLSelectIdentificador()

        Dim cmd As New SqlClient.SqlCommand(cmdSQL, BDados.Conexao)

        Try
            Return CInt(cmd.ExecuteScalar())
        Catch e As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, e), e)
        Catch ex As Exception
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Returns the stored checksum number for the record matching the keys. It uses the same zero
    ''' and blank parameter rules as _existe.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                            ByRef CdCfop As Integer,
                            ByRef CdPessoaUsuaria As Integer,
                            ByRef NoDespesa As Integer,
                            ByRef NoSitTributaria As String,
                            ByRef TxIcms As Decimal) As Integer _
        Implements ITributosDespesaDAL._obterNoCheckSum

        Dim cmdSQL As String = TributosDespesaDALSQL._obterNoCheckSumSQLSelect(CdCfop, CdPessoaUsuaria, NoDespesa, NoSitTributaria, TxIcms)

        Dim cmd As New SqlClient.SqlCommand(cmdSQL, BDados.Conexao)
        If Not CdCfop = 0 Then
            With cmd
                .Parameters.Add("@CdCfop", SqlDbType.Int)
                .Parameters("@CdCfop").Value = CdCfop
            End With
        End If


        If Not CdPessoaUsuaria = 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not NoDespesa = 0 Then
            With cmd
                .Parameters.Add("@NoDespesa", SqlDbType.Int)
                .Parameters("@NoDespesa").Value = NoDespesa
            End With
        End If

        If Not NoSitTributaria.Trim = "" Then
            With cmd
                .Parameters.Add("@NoSitTributaria", SqlDbType.VarChar)
                .Parameters("@NoSitTributaria").Value = NoSitTributaria
            End With
        End If

        If Not TxIcms = 0 Then
            With cmd
                .Parameters.Add("@TxIcms", SqlDbType.Decimal)
                .Parameters("@TxIcms").Value = TxIcms
            End With
        End If

        Try
            ' The query runs twice, first to test for DBNull and then again to convert, so it
            ' makes two round trips. A NULL value returns 0. No row also yields 0, because
            ' IsDBNull(Nothing) is False and CInt(Nothing) is 0.
            If IsDBNull(cmd.ExecuteScalar()) Then
                Return 0
            Else
                Return CInt(cmd.ExecuteScalar())
            End If
        Catch em As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, em), em)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Stores a new checksum for one record. The parameters come from
    ''' _obterComandoCheckSumDeRegistroPAF and the values from the object's five key properties.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TributosDespesaBO As TributosDespesaBO) _
   Implements ITributosDespesaDAL._atualizarCheckSumDeRegistroPAF

        With BDados.Conexao
            Dim dbCmd As DbCommand

            ' cria o comando de atualização do checksum do registro
            dbCmd = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

            ' define os parâmetros do comando
            With TributosDespesaBO


                If Not .CdCfop = 0 Then
                    dbCmd.Parameters("@Cd_Cfop").Value = .CdCfop
                Else
                    dbCmd.Parameters("@Cd_Cfop").Value = DBNull.Value
                End If

                If Not .CdPessoaUsuaria = 0 Then
                    dbCmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    dbCmd.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
                End If

                If Not .NoDespesa = 0 Then
                    dbCmd.Parameters("@No_Despesa").Value = .NoDespesa
                Else
                    dbCmd.Parameters("@No_Despesa").Value = DBNull.Value
                End If

                ' Here only Nothing becomes NULL and an empty string is sent as "", whereas
                ' _incluir and _alterar map "" to NULL as well.
                If Not .NoSitTributaria Is Nothing Then
                    dbCmd.Parameters("@No_SitTributaria").Value = .NoSitTributaria
                Else
                    dbCmd.Parameters("@No_SitTributaria").Value = DBNull.Value
                End If

                If Not .TxIcms = 0 Then
                    dbCmd.Parameters("@Tx_Icms").Value = .TxIcms
                Else
                    dbCmd.Parameters("@Tx_Icms").Value = DBNull.Value
                End If


            End With

            Try
                dbCmd.ExecuteNonQuery()
            Catch em As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dbCmd, em), em)
            Catch e As Exception
                Throw e
            End Try

        End With

    End Sub
    ''' <summary>
    ''' Runs the parameterless table-level checksum update from _selectUpDateCheckSumDeTabelaPAFSQL,
    ''' which does not depend on any single record.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) _
  Implements ITributosDespesaDAL._atualizarCheckSumDeTabelaPAF

        With BDados.Conexao
            Dim dbCmd As DbCommand
            ' cria o comando de atualização do checksum da tabela
            dbCmd = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

            Try
                dbCmd.ExecuteNonQuery()
            Catch em As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dbCmd, em), em)
            Catch e As Exception
                Throw e
            End Try

        End With

    End Sub
    ''' <summary>
    ''' Returns True only when the query's single value equals 0; any other number gives False.
    ''' Unlike the other methods, SQL errors here are not wrapped in ExecuteSqlException.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean _
      Implements ITributosDespesaDAL._validarCheckSumDeTabelaPAF
        Dim cmdSQL As String = TributosDespesaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        Dim cmd As New SqlClient.SqlCommand(cmdSQL, BDados.Conexao)
        Dim _result As Boolean = False
        If cmd.ExecuteScalar() = 0 Then
            _result = True
        End If
        Return _result
    End Function

    ''' <summary>
    ''' Checks one record's checksum. It maps the five keys to NULL the same way
    ''' _atualizarCheckSumDeRegistroPAF does and returns True only when the query's value is 0.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TributosDespesaBO As TributosDespesaBO) As Boolean _
      Implements ITributosDespesaDAL._validarCheckSumDeRegistroPAF

        Dim cmdSQL As String = TributosDespesaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        Dim cmd As New SqlClient.SqlCommand(cmdSQL, BDados.Conexao)
        ' The parameters are declared here instead of through a factory. The VarChar size of 3
        ' cuts a longer situation to 3 characters when sent, and the source-column names matter
        ' only to data adapters.
        cmd.Parameters.Add("@Cd_Cfop", SqlDbType.Int, 10, "Cd_Cfop")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@No_Despesa", SqlDbType.Int, 10, "No_Despesa")
        cmd.Parameters.Add("@No_SitTributaria", SqlDbType.VarChar, 3, "No_SitTributaria")
        cmd.Parameters.Add("@Tx_Icms", SqlDbType.Decimal, 15, "Tx_Icms")

        With TributosDespesaBO
            If Not .CdCfop = 0 Then
                cmd.Parameters("@Cd_Cfop").Value = .CdCfop
            Else
                cmd.Parameters("@Cd_Cfop").Value = DBNull.Value
            End If

            If Not .CdPessoaUsuaria = 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If

            If Not .NoDespesa = 0 Then
                cmd.Parameters("@No_Despesa").Value = .NoDespesa
            Else
                cmd.Parameters("@No_Despesa").Value = DBNull.Value
            End If

            If Not .NoSitTributaria Is Nothing Then
                cmd.Parameters("@No_SitTributaria").Value = .NoSitTributaria
            Else
                cmd.Parameters("@No_SitTributaria").Value = DBNull.Value
            End If

            If Not .TxIcms = 0 Then
                cmd.Parameters("@Tx_Icms").Value = .TxIcms
            Else
                cmd.Parameters("@Tx_Icms").Value = DBNull.Value
            End If
        End With
        ' _result starts False and is set only on an exact 0, so any other value, positive or
        ' negative, reports a mismatch.
        Dim _result As Boolean
        Try
            If cmd.ExecuteScalar() = 0 Then
                _result = True
            End If
            Return _result
        Catch em As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, em), em)
        Catch ex As Exception
            Throw ex
        End Try

    End Function


#Region "Private"
    ''' <summary>
    ''' Builds the insert command with all eight named parameters, their types and sizes, but no
    ''' values. _incluir looks them up by these exact names, which must match the placeholders in
    ''' _consultarSQLInsert.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim cmdSQL As String = TributosDespesaDALSQL._consultarSQLInsert()

        Dim _cmd As New SqlClient.SqlCommand(cmdSQL, conexao)

        With _cmd
            .Parameters.Add("@Cd_Cfop", SqlDbType.Int, 10, "Cd_Cfop")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_Despesa", SqlDbType.Int, 10, "No_Despesa")
            .Parameters.Add("@No_SitTributaria", SqlDbType.VarChar, 3, "No_SitTributaria")
            .Parameters.Add("@Tx_Icms", SqlDbType.Decimal, 15, "Tx_Icms")
            .Parameters.Add("@Vl_Icms", SqlDbType.Decimal, 15, "Vl_Icms")
            .Parameters.Add("@Vl_TotalItem", SqlDbType.Decimal, 15, "Vl_TotalItem")
        End With

        Return _cmd
    End Function

    ''' <summary>
    ''' Uses the same parameter list as the insert, for _consultarSQLUpdate. When a column is added,
    ''' both lists and both callers have to change together.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim cmdSQL As String = TributosDespesaDALSQL._consultarSQLUpdate()

        Dim _cmd As New SqlClient.SqlCommand(cmdSQL, conexao)

        With _cmd
            .Parameters.Add("@Cd_Cfop", SqlDbType.Int, 10, "Cd_Cfop")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_Despesa", SqlDbType.Int, 10, "No_Despesa")
            .Parameters.Add("@No_SitTributaria", SqlDbType.VarChar, 3, "No_SitTributaria")
            .Parameters.Add("@Tx_Icms", SqlDbType.Decimal, 15, "Tx_Icms")
            .Parameters.Add("@Vl_Icms", SqlDbType.Decimal, 15, "Vl_Icms")
            .Parameters.Add("@Vl_TotalItem", SqlDbType.Decimal, 15, "Vl_TotalItem")
        End With
        Return _cmd
    End Function

    ''' <summary>
    ''' Builds the delete command with only the five key parameters. _excluir assigns their values
    ''' afterwards.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection,
                                              ByRef CdCfop As Integer,
                                              ByRef CdPessoaUsuaria As Integer,
                                              ByRef NoDespesa As Integer,
                                        ByRef NoSitTributaria As String,
                                        ByRef TxIcms As Decimal) As DbCommand
        Dim cmdSQL As String = TributosDespesaDALSQL._consultarSQLDelete()

        Dim _cmd As New SqlClient.SqlCommand(cmdSQL, conexao)

        With _cmd
            .Parameters.Add("@Cd_Cfop", SqlDbType.Int, 10, "Cd_Cfop")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@No_Despesa", SqlDbType.Int, 10, "No_Despesa")
            .Parameters.Add("@No_SitTributaria", SqlDbType.VarChar, 3, "No_SitTributaria")
            .Parameters.Add("@Tx_Icms", SqlDbType.Decimal, 15, "Tx_Icms")
        End With

        Return _cmd
    End Function
    ''' <summary>
    ''' Adds the five key parameters for the per-record checksum update, and
    ''' _atualizarCheckSumDeRegistroPAF assigns their values.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim cmdSQL As String = TributosDespesaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        Dim _cmd As New SqlClient.SqlCommand(cmdSQL, conexao)

        With _cmd
            .Parameters.Add("@Cd_Cfop", SqlDbType.Int, 10, "Cd_Cfop")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@No_Despesa", SqlDbType.Int, 10, "No_Despesa")
            .Parameters.Add("@No_SitTributaria", SqlDbType.VarChar, 3, "No_SitTributaria")
            .Parameters.Add("@Tx_Icms", SqlDbType.Decimal, 15, "Tx_Icms")
        End With

        Return _cmd
    End Function
    ''' <summary>
    ''' Adds no parameters, because the table checksum SQL takes none.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim cmdSQL As String = TributosDespesaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        Dim _cmd As New SqlClient.SqlCommand(cmdSQL, conexao)
        Return _cmd
    End Function
#End Region


End Class
