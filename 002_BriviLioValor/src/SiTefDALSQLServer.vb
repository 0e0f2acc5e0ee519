' Provides SQL Server data access for SiTef records: each call builds a new SqlCommand on the
' SqlConnection held by BancoDeDados, with its SQL text taken from SiTefDALSql. The read methods
' filter on the key trio CdPessoaUsuaria, DsTipoOperacao and NoIdentificacao, binding a parameter
' only for the filters that are set. Insert and update first get a command with all eighteen
' parameters declared by a builder helper, then copy the SiTefBO properties into those parameters,
' turning empty values into DBNull. Every execution catches SqlException and rethrows it as
' ExecuteSqlException, with text from ParaString.MergeSqlEParametro that merges the command and
' the error. The connection must be an open SqlConnection before any method runs.
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.SqlClient

''' <summary>
''' Every member is Private, so callers reach these methods only through an ISiTefDAL reference. The
''' class holds no fields, so nothing is shared between calls beyond the connection passed in each
''' time.
''' </summary>
Public Class SiTefDALSqlServer
    Implements ISiTefDAL

    ''' <summary>
    ''' Each filter is optional: zero or a blank string means that column is not filtered. The open
    ''' DbDataReader returned belongs to the caller, who must close it before the same connection
    ''' can run another command, unless multiple active result sets are enabled on it.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DsTipoOperacao As String = "", Optional ByVal NoIdentificacao As Integer = 0) As Common.DbDataReader Implements ISiTefDAL._consultar
        Dim sql As String = SiTefDALSql._consultarSQLSelect(CdPessoaUsuaria, DsTipoOperacao, NoIdentificacao)

        ' DirectCast throws InvalidCastException if BDados.Conexao is not a SqlConnection.
        ' ExecuteReader needs that connection already open.
        Dim cmm As New SqlClient.SqlCommand(sql, DirectCast(BDados.Conexao, SqlClient.SqlConnection))
        ' The same three values were passed to the SQL builder, and parameters are bound here only
        ' under the same zero and blank tests. If the generated text names a placeholder that is
        ' not bound, SQL Server rejects it as an undeclared variable. Example: (0, "  ", 7) binds
        ' only @NoIdentificacao.
        If CdPessoaUsuaria <> 0 Then
            With cmm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' Trim is used only for the test, and the untrimmed value is the one bound. A Nothing
        ' string throws NullReferenceException here, before any SQL is sent.
        If DsTipoOperacao.Trim() <> "" Then
            With cmm
                .Parameters.Add("@DsTipoOperacao", SqlDbType.VarChar)
                .Parameters("@DsTipoOperacao").Value = DsTipoOperacao
            End With
        End If
        If NoIdentificacao <> 0 Then
            With cmm
                .Parameters.Add("@NoIdentificacao", SqlDbType.Int)
                .Parameters("@NoIdentificacao").Value = NoIdentificacao
            End With
        End If
        Try
            Return cmm.ExecuteReader()
        Catch ex1 As SqlClient.SqlException
            ' The wrapper keeps the SqlException as InnerException, so the server error number
            ' stays available to callers.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Uses the same filter binding as _consultar, but all three keys are required arguments. ByRef
    ''' has no effect on the caller's variables because none of them is assigned.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsTipoOperacao As String, ByRef NoIdentificacao As Integer) As System.Data.Common.DbDataReader Implements ISiTefDAL._obter
        Dim sql As String = SiTefDALSql._obterSQLSelect(CdPessoaUsuaria, DsTipoOperacao, NoIdentificacao)

        Dim cmm As New SqlClient.SqlCommand(sql, DirectCast(BDados.Conexao, SqlClient.SqlConnection))
        If CdPessoaUsuaria <> 0 Then
            With cmm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If DsTipoOperacao.Trim() <> "" Then
            With cmm
                .Parameters.Add("@DsTipoOperacao", SqlDbType.VarChar)
                .Parameters("@DsTipoOperacao").Value = DsTipoOperacao
            End With
        End If
        If NoIdentificacao <> 0 Then
            With cmm
                .Parameters.Add("@NoIdentificacao", SqlDbType.Int)
                .Parameters("@NoIdentificacao").Value = NoIdentificacao
            End With
        End If
        Try
            Return cmm.ExecuteReader()
        Catch ex1 As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Copies the SiTefBO into the insert command from _consultarComandoIncluir. Each lookup by
    ''' name must match a parameter that builder declared exactly, because an unknown name throws
    ''' IndexOutOfRangeException before anything runs.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef SiTefBO As SiTefBO) Implements ISiTefDAL._incluir
        Dim cmm As Common.DbCommand

        With BDados
            cmm = _consultarComandoIncluir(.Conexao)
        End With

        With SiTefBO

            ' A comparison with Nothing tests against the type's default value, so for a numeric
            ' property zero is written as NULL rather than 0.
            If .CdPessoaUsuaria <> Nothing Then
                cmm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmm.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If
            ' IsNot Nothing lets an empty string through as an empty string, so only a Nothing
            ' reference becomes NULL.
            If .DsStatus IsNot Nothing Then
                cmm.Parameters("@Ds_Status").Value = .DsStatus
            Else
                cmm.Parameters("@Ds_Status").Value = DBNull.Value
            End If
            ' VB string comparison treats Nothing and "" as equal, so both become NULL here,
            ' unlike Ds_Status above.
            If .DsTipoOperacao <> String.Empty Then
                cmm.Parameters("@Ds_TipoOperacao").Value = .DsTipoOperacao
            Else
                cmm.Parameters("@Ds_TipoOperacao").Value = DBNull.Value
            End If
            ' For a Date property, Nothing is the default Date, so an unset date is stored as NULL
            ' rather than as that minimum value.
            If .DtPreDatado <> Nothing Then
                cmm.Parameters("@Dt_PreDatado").Value = .DtPreDatado
            Else
                cmm.Parameters("@Dt_PreDatado").Value = DBNull.Value
            End If
            If .DtTransacao <> Nothing Then
                cmm.Parameters("@Dt_Transacao").Value = .DtTransacao
            Else
                cmm.Parameters("@Dt_Transacao").Value = DBNull.Value
            End If
            If .HrTransacaoHost <> Nothing Then
                cmm.Parameters("@Hr_TransacaoHost").Value = .HrTransacaoHost
            Else
                cmm.Parameters("@Hr_TransacaoHost").Value = DBNull.Value
            End If
            If .HrTransacaoLocal <> Nothing Then
                cmm.Parameters("@Hr_TransacaoLocal").Value = .HrTransacaoLocal
            Else
                cmm.Parameters("@Hr_TransacaoLocal").Value = DBNull.Value
            End If
            ' IsDBNull is true only when the property holds DBNull.Value. Zero or False passes
            ' through unchanged, unlike the default-value tests used for the key and date fields.
            If Not IsDBNull(.IcSincronizado) Then
                cmm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmm.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If
            If .NmRede IsNot Nothing Then
                cmm.Parameters("@Nm_Rede").Value = .NmRede
            Else
                cmm.Parameters("@Nm_Rede").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoAutorizacao) Then
                cmm.Parameters("@No_Autorizacao").Value = .NoAutorizacao
            Else
                cmm.Parameters("@No_Autorizacao").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoBDFezAtualizacao) Then
                cmm.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
            Else
                cmm.Parameters("@No_BDFezAtualizacao").Value = DBNull.Value
            End If
            If .NoIdentificacao <> Nothing Then
                cmm.Parameters("@No_Identificacao").Value = .NoIdentificacao
            Else
                cmm.Parameters("@No_Identificacao").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoLote) Then
                cmm.Parameters("@No_Lote").Value = .NoLote
            Else
                cmm.Parameters("@No_Lote").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoRecebimento) Then
                cmm.Parameters("@No_Recebimento").Value = .NoRecebimento
            Else
                cmm.Parameters("@No_Recebimento").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoTipoParcelamento) Then
                cmm.Parameters("@No_TipoParcelamento").Value = .NoTipoParcelamento
            Else
                cmm.Parameters("@No_TipoParcelamento").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoTipoTransacao) Then
                cmm.Parameters("@No_TipoTransacao").Value = .NoTipoTransacao
            Else
                cmm.Parameters("@No_TipoTransacao").Value = DBNull.Value
            End If
            ' Follows the Ds_Status rule: an empty string is stored as empty, and only Nothing
            ' becomes NULL.
            If .NoTransacao IsNot Nothing Then
                cmm.Parameters("@No_Transacao").Value = .NoTransacao
            Else
                cmm.Parameters("@No_Transacao").Value = DBNull.Value
            End If
            If Not IsDBNull(.QtParcelas) Then
                cmm.Parameters("@Qt_Parcelas").Value = .QtParcelas
            Else
                cmm.Parameters("@Qt_Parcelas").Value = DBNull.Value
            End If

        End With
        Try
            ' The count of affected rows is ignored. A key or constraint violation surfaces as a
            ' SqlException and is wrapped below.
            cmm.ExecuteNonQuery()
        Catch ex1 As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Applies the same property-to-parameter mapping as _incluir, and only the SQL text differs.
    ''' When a column is added, both mappings and both builder helpers need the same change.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef SiTefBO As SiTefBO) Implements ISiTefDAL._alterar
        Dim cmm As Common.DbCommand

        With BDados
            cmm = _consultarComandoAtualizar(.Conexao)
        End With

        With SiTefBO

            If .CdPessoaUsuaria <> Nothing Then
                cmm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmm.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If
            If .DsStatus IsNot Nothing Then
                cmm.Parameters("@Ds_Status").Value = .DsStatus
            Else
                cmm.Parameters("@Ds_Status").Value = DBNull.Value
            End If
            If .DsTipoOperacao <> String.Empty Then
                cmm.Parameters("@Ds_TipoOperacao").Value = .DsTipoOperacao
            Else
                cmm.Parameters("@Ds_TipoOperacao").Value = DBNull.Value
            End If
            If .DtPreDatado <> Nothing Then
                cmm.Parameters("@Dt_PreDatado").Value = .DtPreDatado
            Else
                cmm.Parameters("@Dt_PreDatado").Value = DBNull.Value
            End If
            If .DtTransacao <> Nothing Then
                cmm.Parameters("@Dt_Transacao").Value = .DtTransacao
            Else
                cmm.Parameters("@Dt_Transacao").Value = DBNull.Value
            End If
            If .HrTransacaoHost <> Nothing Then
                cmm.Parameters("@Hr_TransacaoHost").Value = .HrTransacaoHost
            Else
                cmm.Parameters("@Hr_TransacaoHost").Value = DBNull.Value
            End If
            If .HrTransacaoLocal <> Nothing Then
                cmm.Parameters("@Hr_TransacaoLocal").Value = .HrTransacaoLocal
            Else
                cmm.Parameters("@Hr_TransacaoLocal").Value = DBNull.Value
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmm.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If
            If .NmRede IsNot Nothing Then
                cmm.Parameters("@Nm_Rede").Value = .NmRede
            Else
                cmm.Parameters("@Nm_Rede").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoAutorizacao) Then
                cmm.Parameters("@No_Autorizacao").Value = .NoAutorizacao
            Else
                cmm.Parameters("@No_Autorizacao").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoBDFezAtualizacao) Then
                cmm.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
            Else
                cmm.Parameters("@No_BDFezAtualizacao").Value = DBNull.Value
            End If
            If .NoIdentificacao <> Nothing Then
                cmm.Parameters("@No_Identificacao").Value = .NoIdentificacao
            Else
                cmm.Parameters("@No_Identificacao").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoLote) Then
                cmm.Parameters("@No_Lote").Value = .NoLote
            Else
                cmm.Parameters("@No_Lote").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoRecebimento) Then
                cmm.Parameters("@No_Recebimento").Value = .NoRecebimento
            Else
                cmm.Parameters("@No_Recebimento").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoTipoParcelamento) Then
                cmm.Parameters("@No_TipoParcelamento").Value = .NoTipoParcelamento
            Else
                cmm.Parameters("@No_TipoParcelamento").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoTipoTransacao) Then
                cmm.Parameters("@No_TipoTransacao").Value = .NoTipoTransacao
            Else
                cmm.Parameters("@No_TipoTransacao").Value = DBNull.Value
            End If
            If .NoTransacao IsNot Nothing Then
                cmm.Parameters("@No_Transacao").Value = .NoTransacao
            Else
                cmm.Parameters("@No_Transacao").Value = DBNull.Value
            End If
            If Not IsDBNull(.QtParcelas) Then
                cmm.Parameters("@Qt_Parcelas").Value = .QtParcelas
            Else
                cmm.Parameters("@Qt_Parcelas").Value = DBNull.Value
            End If

        End With
        Try
            ' The affected-row count is discarded, so an update that matches no row completes
            ' without any error.
            cmm.ExecuteNonQuery()
        Catch ex1 As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The key values are bound as given, with none of the zero or blank to NULL conversion used
    ''' elsewhere. A zero key is therefore sent as 0, and all three parameters are always bound.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsTipoOperacao As String, ByRef NoIdentificacao As Integer) Implements ISiTefDAL._excluir
        Dim cmm As Common.DbCommand

        With BDados
            ' The builder receives the keys but declares only the parameters; their values are
            ' assigned in the next three lines.
            cmm = _consultarComandoExcluir(.Conexao, CdPessoaUsuaria, DsTipoOperacao, NoIdentificacao)
        End With

        cmm.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        cmm.Parameters("@Ds_TipoOperacao").Value = DsTipoOperacao
        cmm.Parameters("@No_Identificacao").Value = NoIdentificacao
        Try
            cmm.ExecuteNonQuery()
        Catch ex1 As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the existence query yields any non-empty first column, and binds filters
    ''' under the same rules as _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsTipoOperacao As String, ByRef NoIdentificacao As Integer) As Boolean Implements ISiTefDAL._existe

        Dim sql As String = SiTefDALSql._existeSQLSelect(CdPessoaUsuaria, DsTipoOperacao, NoIdentificacao)

        Dim cmm As New SqlClient.SqlCommand(sql, DirectCast(BDados.Conexao, SqlClient.SqlConnection))
        If CdPessoaUsuaria <> 0 Then
            With cmm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If DsTipoOperacao.Trim() <> "" Then
            With cmm
                .Parameters.Add("@DsTipoOperacao", SqlDbType.VarChar)
                .Parameters("@DsTipoOperacao").Value = DsTipoOperacao
            End With
        End If
        If NoIdentificacao <> 0 Then
            With cmm
                .Parameters.Add("@NoIdentificacao", SqlDbType.Int)
                .Parameters("@NoIdentificacao").Value = NoIdentificacao
            End With
        End If
        Try
            ' ExecuteScalar gives Nothing when there are no rows. Converted to String, it compares
            ' equal to String.Empty in VB, so the result is False. Example: no matching row gives
            ' Nothing, then False; a row whose first column is "1" gives True.
            Dim ret As String = cmm.ExecuteScalar()
            If ret <> String.Empty Then
                Return True
            End If

            Return False

        Catch ex1 As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads a single value from SiTefDALSql._consultarSQLSelectIdentificador with no parameters.
    ''' This method does not change any data.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ISiTefDAL._consultarIdentificador
        Dim sql As String = SiTefDALSql._consultarSQLSelectIdentificador()

        Dim cmm As New SqlClient.SqlCommand(sql, DirectCast(BDados.Conexao, SqlClient.SqlConnection))
        Try
            ' The Object from ExecuteScalar is converted to Integer by late binding, so Nothing,
            ' returned when there is no row, becomes 0.
            Return cmm.ExecuteScalar()
        Catch ex1 As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads the checksum for the filtered record, with binding identical to _existe. A NULL result
    ''' is returned as 0.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsTipoOperacao As String, ByRef NoIdentificacao As Integer) As Integer Implements ISiTefDAL._obterNoCheckSum
        Dim sql As String = SiTefDALSql._obterNoCheckSumSQLSelect(CdPessoaUsuaria, DsTipoOperacao, NoIdentificacao)

        Dim cmm As New SqlClient.SqlCommand(sql, DirectCast(BDados.Conexao, SqlClient.SqlConnection))
        If CdPessoaUsuaria <> 0 Then
            With cmm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If DsTipoOperacao.Trim() <> "" Then
            With cmm
                .Parameters.Add("@DsTipoOperacao", SqlDbType.VarChar)
                .Parameters("@DsTipoOperacao").Value = DsTipoOperacao
            End With
        End If
        If NoIdentificacao <> 0 Then
            With cmm
                .Parameters.Add("@NoIdentificacao", SqlDbType.Int)
                .Parameters("@NoIdentificacao").Value = NoIdentificacao
            End With
        End If
        Try
            ' The command runs once only to test for DBNull, mapping a NULL result to 0. When the
            ' value is not null, the command is executed again to return it, so the query reaches
            ' the server twice.
            If IsDBNull(cmm.ExecuteScalar()) Then
                Return 0
            End If
            Return cmm.ExecuteScalar()
        Catch ex1 As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Declares every insert parameter with a type, a size and a source column, and leaves the
    ''' values unset for _incluir to fill. Source column names matter only if a DataAdapter uses
    ''' this command. For VarChar, the size caps what is sent, so a four-character status is cut to
    ''' three. For Int, Bit and DateTime, the size has no effect.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String = SiTefDALSql._consultarSQLInsert()

        Dim cmm As New SqlClient.SqlCommand(sql, DirectCast(conexao, SqlClient.SqlConnection))
        With cmm
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ds_Status", SqlDbType.VarChar, 3, "Ds_Status")
            .Parameters.Add("@Ds_TipoOperacao", SqlDbType.VarChar, 3, "Ds_TipoOperacao")
            .Parameters.Add("@Dt_PreDatado", SqlDbType.DateTime, 10, "Dt_PreDatado")
            .Parameters.Add("@Dt_Transacao", SqlDbType.DateTime, 10, "Dt_Transacao")
            .Parameters.Add("@Hr_TransacaoHost", SqlDbType.DateTime, 10, "Hr_TransacaoHost")
            .Parameters.Add("@Hr_TransacaoLocal", SqlDbType.DateTime, 10, "Hr_TransacaoLocal")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_Rede", SqlDbType.VarChar, 8, "Nm_Rede")
            .Parameters.Add("@No_Autorizacao", SqlDbType.Int, 10, "No_Autorizacao")
            .Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")
            .Parameters.Add("@No_Identificacao", SqlDbType.Int, 10, "No_Identificacao")
            .Parameters.Add("@No_Lote", SqlDbType.Int, 10, "No_Lote")
            .Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")
            .Parameters.Add("@No_TipoParcelamento", SqlDbType.Int, 10, "No_TipoParcelamento")
            .Parameters.Add("@No_TipoTransacao", SqlDbType.Int, 10, "No_TipoTransacao")
            .Parameters.Add("@No_Transacao", SqlDbType.VarChar, 12, "No_Transacao")
            .Parameters.Add("@Qt_Parcelas", SqlDbType.Int, 10, "Qt_Parcelas")
        End With
        Return cmm
    End Function

    ''' <summary>
    ''' Declares the same eighteen parameters as the insert builder. Their names must match both the
    ''' update SQL text and the lookups in _alterar.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String = SiTefDALSql._consultarSQLUpdate()

        Dim cmm As New SqlClient.SqlCommand(sql, DirectCast(conexao, SqlClient.SqlConnection))
        With cmm
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ds_Status", SqlDbType.VarChar, 3, "Ds_Status")
            .Parameters.Add("@Ds_TipoOperacao", SqlDbType.VarChar, 3, "Ds_TipoOperacao")
            .Parameters.Add("@Dt_PreDatado", SqlDbType.DateTime, 10, "Dt_PreDatado")
            .Parameters.Add("@Dt_Transacao", SqlDbType.DateTime, 10, "Dt_Transacao")
            .Parameters.Add("@Hr_TransacaoHost", SqlDbType.DateTime, 10, "Hr_TransacaoHost")
            .Parameters.Add("@Hr_TransacaoLocal", SqlDbType.DateTime, 10, "Hr_TransacaoLocal")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_Rede", SqlDbType.VarChar, 8, "Nm_Rede")
            .Parameters.Add("@No_Autorizacao", SqlDbType.Int, 10, "No_Autorizacao")
            .Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")
            .Parameters.Add("@No_Identificacao", SqlDbType.Int, 10, "No_Identificacao")
            .Parameters.Add("@No_Lote", SqlDbType.Int, 10, "No_Lote")
            .Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")
            .Parameters.Add("@No_TipoParcelamento", SqlDbType.Int, 10, "No_TipoParcelamento")
            .Parameters.Add("@No_TipoTransacao", SqlDbType.Int, 10, "No_TipoTransacao")
            .Parameters.Add("@No_Transacao", SqlDbType.VarChar, 12, "No_Transacao")
            .Parameters.Add("@Qt_Parcelas", SqlDbType.Int, 10, "Qt_Parcelas")
        End With
        Return cmm
    End Function

    ''' <summary>
    ''' Declares only the three key parameters, with no values set, and _excluir assigns them after
    ''' this returns. The key arguments it receives are not read here.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef DsTipoOperacao As String, ByRef NoIdentificacao As Integer) As Common.DbCommand

        Dim sql As String = SiTefDALSql._consultarSQLDelete()

        Dim cmm As New SqlClient.SqlCommand(sql, DirectCast(conexao, SqlClient.SqlConnection))
        With cmm
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ds_TipoOperacao", SqlDbType.VarChar, 3, "Ds_TipoOperacao")
            .Parameters.Add("@No_Identificacao", SqlDbType.Int, 10, "No_Identificacao")
        End With
        Return cmm
    End Function
End Class
