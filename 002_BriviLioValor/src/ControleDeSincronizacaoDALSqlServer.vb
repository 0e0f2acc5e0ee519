' Reads and writes the per-table sync control records in SQL Server, each keyed by a table name
' and carrying last-update, last-sent and last-received counters, and runs the checksum queries
' that maintain and check them. Every method takes SQL text from ControleDeSincronizacaoDALSQL and
' runs it on the connection held by the BancoDeDados it is given. Insert, update and delete get
' pre-built commands from the Comandos region and then fill in values. Lookups add parameters only
' for the filters they use. Every method turns a SqlException into an ExecuteSqlException whose
' message ParaString.MergeSqlEParametro builds from the command and the error.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.Common
Imports BriviLio.Valor.Comum.Conversor


''' <summary>
''' The class keeps no state of its own. Anything that lasts between calls, such as an open
''' connection, lives in the BancoDeDados passed in.
''' </summary>
Public Class ControleDeSincronizacaoDALSqlServer
    Implements IControleDeSincronizacaoDAL

    ''' <summary>
    ''' Zero or blank arguments mean no filter. The same arguments go to both the SQL builder and
    ''' the parameter code, so a placeholder appears in the text exactly when a parameter is bound
    ''' for it. The reader is returned open and the caller must close it.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados,
                               Optional ByVal NmTabela As String = "",
                               Optional ByVal NoUltimaAtualizacaoInicial As Int32 = 0,
                               Optional ByVal NoUltimaAtualizacaoFinal As Int32 = 0,
                               Optional ByVal NoUltimaAtualizacaoEnviada As Int32 = 0,
                               Optional ByVal NoUltimaAtualizacaoRecebida As Int32 = 0) As DbDataReader _
        Implements IControleDeSincronizacaoDAL._consultar

        ' The SQL builder gets every filter and decides which WHERE clauses to emit. The parameter
        ' blocks below use the same conditions to match those placeholders.
        Dim SQL As String = ControleDeSincronizacaoDALSQL._consultarSQLSelect(NmTabela, NoUltimaAtualizacaoInicial, NoUltimaAtualizacaoFinal, NoUltimaAtualizacaoEnviada, NoUltimaAtualizacaoRecebida)
        Dim Cmd As SqlCommand = New SqlCommand(SQL, BDados.Conexao)

        ' This name parameter is spelled @NmTabela, while the insert, update and delete commands
        ' use @Nm_Tabela. Each must match the SQL text it goes with.
        If NmTabela.Trim <> "" Then
            With Cmd.Parameters
                .Add("@NmTabela", SqlDbType.VarChar)
                .Item("@NmTabela").Value = NmTabela
            End With
        End If

        ' The range filter is bound only when both ends are nonzero. For example, Inicial 10 with
        ' Final 0 binds neither value.
        If NoUltimaAtualizacaoInicial <> 0 And NoUltimaAtualizacaoFinal <> 0 Then
            With Cmd.Parameters
                .Add("@NoUltimaAtualizacaoInicial", SqlDbType.Int)
                .Add("@NoUltimaAtualizacaoFinal", SqlDbType.Int)
                .Item("@NoUltimaAtualizacaoInicial").Value = NoUltimaAtualizacaoInicial
                .Item("@NoUltimaAtualizacaoFinal").Value = NoUltimaAtualizacaoFinal
            End With
        End If

        If NoUltimaAtualizacaoEnviada <> 0 Then
            With Cmd.Parameters
                .Add("@NoUltimaAtualizacaoEnviada", SqlDbType.Int)
                .Item("@NoUltimaAtualizacaoEnviada").Value = NoUltimaAtualizacaoEnviada
            End With
        End If

        If NoUltimaAtualizacaoRecebida <> 0 Then
            With Cmd.Parameters
                .Add("@NoUltimaAtualizacaoRecebida", SqlDbType.Int)
                .Item("@NoUltimaAtualizacaoRecebida").Value = NoUltimaAtualizacaoRecebida
            End With
        End If

        Try
            ' The reader is returned without closing the command, so the connection stays busy
            ' until the caller finishes with the reader.
            Return Cmd.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Works like _consultar with only the table-name filter, using the SQL from _obterSQLSelect.
    ''' NmTabela is passed ByRef but is never changed here.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados,
                                  ByRef NmTabela As String) As DbDataReader _
         Implements IControleDeSincronizacaoDAL._obter

        Dim SQL As String = ControleDeSincronizacaoDALSQL._obterSQLSelect(NmTabela)
        Dim Cmd As SqlCommand = New SqlCommand(SQL, BDados.Conexao)

        If NmTabela.Trim <> "" Then
            With Cmd.Parameters
                .Add("@NmTabela", SqlDbType.VarChar)
                .Item("@NmTabela").Value = NmTabela
            End With
        End If

        Try
            Return Cmd.ExecuteReader()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one control row from the business object. A blank table name is stored as NULL. The
    ''' three counters are copied unless they hold DBNull.
    ''' </summary>
    Private _
        Sub _incluir(ByRef BDados As BancoDeDados, ByRef ControleDeSincronizacaoBO As ControleDeSincronizacaoBO) _
            Implements IControleDeSincronizacaoDAL._incluir

        ' The command comes with its four parameters already declared, so only their values are
        ' set here.
        Dim Cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With ControleDeSincronizacaoBO
            If .NmTabela <> String.Empty Then
                Cmd.Parameters("@Nm_Tabela").Value = .NmTabela
            Else
                Cmd.Parameters("@Nm_Tabela").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoUltimaAtualizacao) Then
                Cmd.Parameters("@No_UltimaAtualizacao").Value = .NoUltimaAtualizacao
            Else
                Cmd.Parameters("@No_UltimaAtualizacao").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoUltimaAtualizacaoEnviada) Then
                Cmd.Parameters("@No_UltimaAtualizacaoEnviada").Value = .NoUltimaAtualizacaoEnviada
            Else
                Cmd.Parameters("@No_UltimaAtualizacaoEnviada").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoUltimaAtualizacaoRecebida) Then
                Cmd.Parameters("@No_UltimaAtualizacaoRecebida").Value = .NoUltimaAtualizacaoRecebida
            Else
                Cmd.Parameters("@No_UltimaAtualizacaoRecebida").Value = DBNull.Value
            End If
        End With

        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private _
        Sub _alterar(ByRef BDados As BancoDeDados, ByRef ControleDeSincronizacaoBO As ControleDeSincronizacaoBO) _
            Implements IControleDeSincronizacaoDAL._alterar

        Dim Cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With ControleDeSincronizacaoBO
            If .NmTabela <> String.Empty Then
                Cmd.Parameters("@Nm_Tabela").Value = .NmTabela
            Else
                Cmd.Parameters("@Nm_Tabela").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoUltimaAtualizacao) Then
                Cmd.Parameters("@No_UltimaAtualizacao").Value = .NoUltimaAtualizacao
            Else
                Cmd.Parameters("@No_UltimaAtualizacao").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoUltimaAtualizacaoEnviada) Then
                Cmd.Parameters("@No_UltimaAtualizacaoEnviada").Value = .NoUltimaAtualizacaoEnviada
            Else
                Cmd.Parameters("@No_UltimaAtualizacaoEnviada").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoUltimaAtualizacaoRecebida) Then
                Cmd.Parameters("@No_UltimaAtualizacaoRecebida").Value = .NoUltimaAtualizacaoRecebida
            Else
                Cmd.Parameters("@No_UltimaAtualizacaoRecebida").Value = DBNull.Value
            End If
        End With

        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private _
        Sub _excluir(ByRef BDados As BancoDeDados, ByRef NmTabela As String) _
            Implements IControleDeSincronizacaoDAL._excluir

        Dim Cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, NmTabela)
        Cmd.Parameters("@Nm_Tabela").Value = NmTabela
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the query's first column holds a non-empty value.
    ''' </summary>
    Private _
        Function _existe(ByRef BDados As BancoDeDados, ByRef NmTabela As String) As Boolean _
        Implements IControleDeSincronizacaoDAL._existe

        Dim SQL As String = ControleDeSincronizacaoDALSQL._existeSQLSelect(NmTabela)
        Dim Cmd As SqlCommand = New SqlCommand(SQL, BDados.Conexao)

        If NmTabela.Trim <> "" Then
            With Cmd.Parameters
                .Add("@NmTabela", SqlDbType.VarChar)
                .Item("@NmTabela").Value = NmTabela
            End With
        End If

        Dim RetornoConsulta As String
        Try
            RetornoConsulta = Cmd.ExecuteScalar
            ' If no row is found, ExecuteScalar returns Nothing. VB compares a Nothing string as
            ' equal to String.Empty, so that case returns False.
            If RetornoConsulta <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Returns the first column of the identifier query, converted to Int32 by implicit conversion.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 _
        Implements IControleDeSincronizacaoDAL._consultarIdentificador

        Dim SQL As String = ControleDeSincronizacaoDALSQL._consultarSQLSelectIdentificador
        Dim Cmd As SqlCommand = New SqlCommand(SQL, BDados.Conexao)

        Try
            _consultarIdentificador = Cmd.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored checksum for a table, or 0 when the database gives NULL.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                                  ByRef NmTabela As String) As Int32 _
         Implements IControleDeSincronizacaoDAL._obterNoCheckSum

        Dim SQL As String = ControleDeSincronizacaoDALSQL._obterNoCheckSumSQLSelect(NmTabela)
        Dim Cmd As SqlCommand = New SqlCommand(SQL, BDados.Conexao)

        If NmTabela.Trim <> "" Then
            With Cmd.Parameters
                .Add("@NmTabela", SqlDbType.VarChar)
                .Item("@NmTabela").Value = NmTabela
            End With
        End If

        Try
            ' The scalar query runs once for the NULL test and again to read the value, so the
            ' database is queried twice per call.
            If IsDBNull(Cmd.ExecuteScalar) Then
                _obterNoCheckSum = 0
            Else
                _obterNoCheckSum = Cmd.ExecuteScalar
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Counts the control rows that relate to the given update number. The exact rule lives in the
    ''' SQL text.
    ''' </summary>
    Private _
        Function _verificaQtTabelasAtualizadasNoControleDeSincronizacao(ByRef BDados As BancoDeDados,
                                                                        ByVal NoUltimaAtualizacao As Int32) As Int32 _
        Implements IControleDeSincronizacaoDAL._verificaQtTabelasAtualizadasNoControleDeSincronizacao

        Dim SQL As String = ControleDeSincronizacaoDALSQL.ConsultarSQLQtTabelasAtualizadasNoControleDeSincronizacao
        Dim Cmd As SqlCommand = New SqlCommand(SQL, BDados.Conexao)
        With Cmd.Parameters
            ' The Int32 argument is bound as BigInt, matching the BigInt counter parameters used
            ' by insert and update.
            .Add("@NoUltimaAtualizacao", SqlDbType.BigInt)
            .Item("@NoUltimaAtualizacao").Value = NoUltimaAtualizacao
        End With

        Try
            _verificaQtTabelasAtualizadasNoControleDeSincronizacao = Cmd.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the row-checksum update statement as it stands. The command carries no parameters, so
    ''' the business object adds nothing to it.
    ''' </summary>
    Private _
        Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                            ByRef ControleDeSincronizacaoBO As ControleDeSincronizacaoBO) _
        Implements IControleDeSincronizacaoDAL._atualizarCheckSumDeRegistroPAF

        Dim Cmd As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With ControleDeSincronizacaoBO

        End With

        Try
            Cmd.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Runs the table-level checksum update statement with no parameters.
    ''' </summary>
    Private _
        Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) _
        Implements IControleDeSincronizacaoDAL._atualizarCheckSumDeTabelaPAF

        Dim Cmd As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            Cmd.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the validation query's scalar result equals 0. Any other value leaves
    ''' the preset False.
    ''' </summary>
    Private _
        Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean _
        Implements IControleDeSincronizacaoDAL._validarCheckSumDeTabelaPAF

        Dim SQL As String = ControleDeSincronizacaoDALSQL._selectValidarCheckSumDeTabelaPAFSQL
        Dim Cmd As SqlCommand = New SqlCommand(SQL, BDados.Conexao)

        ' Set to False before the query, so the result stays False unless the count check
        ' succeeds.
        _validarCheckSumDeTabelaPAF = False
        Try
            If Cmd.ExecuteScalar = 0 Then
                _validarCheckSumDeTabelaPAF = True
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Runs the row validation query with no parameters. It returns True when the scalar is 0;
    ''' otherwise the function ends with the Boolean default, False.
    ''' </summary>
    Private _
        Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                               ByRef ControleDeSincronizacaoBO As ControleDeSincronizacaoBO) As Boolean _
        Implements IControleDeSincronizacaoDAL._validarCheckSumDeRegistroPAF

        Dim SQL As String = ControleDeSincronizacaoDALSQL._selectValidarCheckSumDeRegistroPAFSQL
        Dim Cmd As SqlCommand = New SqlCommand(SQL, BDados.Conexao)

        With ControleDeSincronizacaoBO
        End With

        Try
            If Cmd.ExecuteScalar = 0 Then
                _validarCheckSumDeRegistroPAF = True
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function



#Region "Comandos"

    ''' <summary>
    ''' Builds the INSERT command used by _incluir. The parameter names declared here are the keys
    ''' _incluir uses to set values, so renaming one breaks that lookup.
    ''' </summary>
    Private _
        Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As DbCommand

        Dim SQL As String = ControleDeSincronizacaoDALSQL._consultarSQLInsert

        Dim Cmd As SqlCommand = New SqlCommand(SQL, conexao)
        ' The fourth argument maps each parameter to a source column, which matters only if the
        ' command is used with a data adapter. The name parameter is limited to 200 characters.
        Cmd.Parameters.Add("@Nm_Tabela", SqlDbType.VarChar, 200, "Nm_Tabela")
        Cmd.Parameters.Add("@No_UltimaAtualizacao", SqlDbType.BigInt, 15, "No_UltimaAtualizacao")
        Cmd.Parameters.Add("@No_UltimaAtualizacaoEnviada", SqlDbType.BigInt, 15, "No_UltimaAtualizacaoEnviada")
        Cmd.Parameters.Add("@No_UltimaAtualizacaoRecebida", SqlDbType.BigInt, 15, "No_UltimaAtualizacaoRecebida")
        Return Cmd
    End Function

    ''' <summary>
    ''' Builds the UPDATE command used by _alterar, with the same four parameters and names as the
    ''' insert command.
    ''' </summary>
    Private _
        Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        Dim SQL As String = ControleDeSincronizacaoDALSQL._consultarSQLUpdate

        Dim Cmd As SqlCommand = New SqlCommand(SQL, conexao)
        Cmd.Parameters.Add("@Nm_Tabela", SqlDbType.VarChar, 200, "Nm_Tabela")
        Cmd.Parameters.Add("@No_UltimaAtualizacao", SqlDbType.BigInt, 15, "No_UltimaAtualizacao")
        Cmd.Parameters.Add("@No_UltimaAtualizacaoEnviada", SqlDbType.BigInt, 15, "No_UltimaAtualizacaoEnviada")
        Cmd.Parameters.Add("@No_UltimaAtualizacaoRecebida", SqlDbType.BigInt, 15, "No_UltimaAtualizacaoRecebida")
        Return Cmd
    End Function

    Private _
        Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef NmTabela As String) As DbCommand

        Dim SQL As String = ControleDeSincronizacaoDALSQL._consultarSQLDelete

        Dim Cmd As SqlCommand = New SqlCommand(SQL, conexao)
        Cmd.Parameters.Add("@Nm_Tabela", SqlDbType.VarChar, 200, "Nm_Tabela")
        Return Cmd
    End Function

    ''' <summary>
    ''' Wraps the row-checksum update SQL in a command with no parameters.
    ''' </summary>
    Private _
        Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand

        Dim SQL As String = ControleDeSincronizacaoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL

        Return New SqlCommand(SQL, conexao)

    End Function

    ''' <summary>
    ''' Wraps the table-checksum update SQL in a command with no parameters, for
    ''' _atualizarCheckSumDeTabelaPAF.
    ''' </summary>
    Private _
        Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) _
        As DbCommand

        Dim SQL As String = ControleDeSincronizacaoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL

        Return New SqlCommand(SQL, conexao)
    End Function

#End Region

End Class
