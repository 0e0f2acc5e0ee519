' Data access for one table of transaction records on SQL Server, with each operation reached
' through the ITecBanDAL interface because every member here is Private. The SQL text comes from
' TecBanDALSQL, and the commands run on the SqlConnection held by the caller's BancoDeDados.
' Queries add a named parameter only for key values that are set. Inserts and updates fill a full
' set of parameters from a TecBanBO, sending DBNull for unset values. Any SqlException is rethrown
' as ExecuteSqlException, and any other exception propagates unchanged.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Stateless: no fields are kept, so each call builds a new SqlCommand on the connection passed in
''' through BDados. The connection must therefore be a SqlConnection, or the CType casts throw
''' InvalidCastException.
''' </summary>
Public Class TecBanDALSqlServer : Implements ITecBanDAL

#Region "[ consultar ]"

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DsTipoOperacao As String = "", Optional ByVal NoIdentificacao As Integer = 0) As DbDataReader Implements ITecBanDAL._consultar

        Dim strSQL As String
        ' The same three values decide both the SQL text and which parameters are added below. Any
        ' placeholder the text uses must have a matching parameter, or SQL Server reports an
        ' undeclared variable.
        strSQL = TecBanDALSQL._consultarSQLSelect(CdPessoaUsuaria, DsTipoOperacao, NoIdentificacao)

        Dim sc As New SqlCommand(strSQL, CType(BDados.Conexao, SqlConnection))
        With sc
            ' Zero means "no filter" for the integer keys, so a real key of 0 cannot be searched
            ' for through this method.
            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If
            ' DsTipoOperacao must not be Nothing, because Trim is called on it. A value of spaces
            ' only counts as no filter, but a non-blank value is sent untrimmed.
            If DsTipoOperacao.Trim <> "" Then
                .Parameters.Add("@DsTipoOperacao", SqlDbType.VarChar)
                .Parameters("@DsTipoOperacao").Value = DsTipoOperacao
            End If
            If NoIdentificacao <> 0 Then
                .Parameters.Add("@NoIdentificacao", SqlDbType.Int)
                .Parameters("@NoIdentificacao").Value = NoIdentificacao
            End If
        End With

        Try
            ' The reader is handed to the caller, who must close it. While it is open, the
            ' connection cannot run another command unless the connection allows multiple active
            ' result sets.
            Return sc.ExecuteReader
        Catch ex As SqlException
            ' Wraps the database error with a message built by ParaString.MergeSqlEParametro from
            ' the command and the exception, keeping the original as the inner exception.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sc, ex), ex)
        Catch
            ' A bare Throw rethrows any other exception with its original stack trace.
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Works the same way as _consultar but takes its SQL from _obterSQLSelect, and all three keys
    ''' are required arguments. They are passed ByRef but never assigned, so the caller's variables
    ''' are not changed.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsTipoOperacao As String, ByRef NoIdentificacao As Integer) As DbDataReader Implements ITecBanDAL._obter

        Dim strSQL As String
        strSQL = TecBanDALSQL._obterSQLSelect(CdPessoaUsuaria, DsTipoOperacao, NoIdentificacao)

        Dim sc As New SqlCommand(strSQL, CType(BDados.Conexao, SqlConnection))
        With sc
            ' The same filter rules apply: a zero key or a blank DsTipoOperacao adds no parameter,
            ' and a Nothing DsTipoOperacao throws on Trim.
            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If
            If DsTipoOperacao.Trim <> "" Then
                .Parameters.Add("@DsTipoOperacao", SqlDbType.VarChar)
                .Parameters("@DsTipoOperacao").Value = DsTipoOperacao
            End If
            If NoIdentificacao <> 0 Then
                .Parameters.Add("@NoIdentificacao", SqlDbType.Int)
                .Parameters("@NoIdentificacao").Value = NoIdentificacao
            End If
        End With

        Try
            ' As in _consultar, the open reader belongs to the caller.
            Return sc.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sc, ex), ex)
        Catch
            Throw
        End Try


    End Function

#End Region

#Region "[ incluir ]"

    ''' <summary>
    ''' Inserts one record built from the TecBanBO, sending DBNull for every field the object leaves
    ''' unset. The rule for "unset" depends on the field, as traced below.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef TecBanBO As TecBanBO) Implements ITecBanDAL._incluir
        ' A new command with every insert parameter already declared is built on each call, so
        ' only the values need to be set here.
        Dim cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With TecBanBO
            ' Zero counts as unset for this key and is stored as NULL, so an insert can never
            ' store a literal 0 here.
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' Only Nothing becomes NULL here; an empty string is sent as an empty string.
            If .DsStatus IsNot Nothing Then
                cmd.Parameters("@Ds_Status").Value = .DsStatus
            Else
                cmd.Parameters("@Ds_Status").Value = Convert.DBNull
            End If
            ' In Visual Basic, a string compared with String.Empty treats Nothing as empty, so
            ' both Nothing and "" become NULL here, unlike DsStatus above.
            If .DsTipoOperacao <> String.Empty Then
                cmd.Parameters("@Ds_TipoOperacao").Value = .DsTipoOperacao
            Else
                cmd.Parameters("@Ds_TipoOperacao").Value = Convert.DBNull
            End If
            ' Comparing with Nothing tests against the type's default value, so a field still at
            ' its default is stored as NULL rather than as that default.
            If .DtPreDatado <> Nothing Then
                cmd.Parameters("@Dt_PreDatado").Value = .DtPreDatado
            Else
                cmd.Parameters("@Dt_PreDatado").Value = Convert.DBNull
            End If
            If .DtTransacao <> Nothing Then
                cmd.Parameters("@Dt_Transacao").Value = .DtTransacao
            Else
                cmd.Parameters("@Dt_Transacao").Value = Convert.DBNull
            End If
            If .HrTransacaoHost <> Nothing Then
                cmd.Parameters("@Hr_TransacaoHost").Value = .HrTransacaoHost
            Else
                cmd.Parameters("@Hr_TransacaoHost").Value = Convert.DBNull
            End If
            If .HrTransacaoLocal <> Nothing Then
                cmd.Parameters("@Hr_TransacaoLocal").Value = .HrTransacaoLocal
            Else
                cmd.Parameters("@Hr_TransacaoLocal").Value = Convert.DBNull
            End If
            ' This becomes NULL only when the property holds DBNull.Value itself. A 0 or False
            ' value is sent as is, unlike the zero rule for CdPessoaUsuaria.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NmRede IsNot Nothing Then
                cmd.Parameters("@Nm_Rede").Value = .NmRede
            Else
                cmd.Parameters("@Nm_Rede").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoAutorizacao) Then
                cmd.Parameters("@No_Autorizacao").Value = .NoAutorizacao
            Else
                cmd.Parameters("@No_Autorizacao").Value = Convert.DBNull
            End If
            ' This key, like CdPessoaUsuaria, is stored as NULL when zero.
            If .NoIdentificacao <> 0 Then
                cmd.Parameters("@No_Identificacao").Value = .NoIdentificacao
            Else
                cmd.Parameters("@No_Identificacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoLote) Then
                cmd.Parameters("@No_Lote").Value = .NoLote
            Else
                cmd.Parameters("@No_Lote").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoRecebimento) Then
                cmd.Parameters("@No_Recebimento").Value = .NoRecebimento
            Else
                cmd.Parameters("@No_Recebimento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoParcelamento) Then
                cmd.Parameters("@No_TipoParcelamento").Value = .NoTipoParcelamento
            Else
                cmd.Parameters("@No_TipoParcelamento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoTransacao) Then
                cmd.Parameters("@No_TipoTransacao").Value = .NoTipoTransacao
            Else
                cmd.Parameters("@No_TipoTransacao").Value = Convert.DBNull
            End If
            ' A Nothing transaction number becomes NULL, while an empty string is sent as empty.
            If .NoTransacao IsNot Nothing Then
                cmd.Parameters("@No_Transacao").Value = .NoTransacao
            Else
                cmd.Parameters("@No_Transacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtParcelas) Then
                cmd.Parameters("@Qt_Parcelas").Value = .QtParcelas
            Else
                cmd.Parameters("@Qt_Parcelas").Value = Convert.DBNull
            End If
        End With

        Try
            ' ExecuteNonQuery's affected-row count is ignored, so an insert that writes no row
            ' does not raise an error here.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch
            Throw
        End Try

    End Sub

#End Region

#Region "[ alterar ]"

    ''' <summary>
    ''' Updates a record using exactly the same value-to-NULL mapping as _incluir. Changing the
    ''' handling of a field in one method without the other would make inserts and updates store
    ''' different values for the same object.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef TecBanBO As TecBanBO) Implements ITecBanDAL._alterar
        ' The update command declares the same parameter names as the insert command, so the
        ' assignments below match it one for one.
        Dim cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With TecBanBO
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .DsStatus IsNot Nothing Then
                cmd.Parameters("@Ds_Status").Value = .DsStatus
            Else
                cmd.Parameters("@Ds_Status").Value = Convert.DBNull
            End If
            ' As in _incluir, both Nothing and "" are sent as NULL.
            If .DsTipoOperacao <> String.Empty Then
                cmd.Parameters("@Ds_TipoOperacao").Value = .DsTipoOperacao
            Else
                cmd.Parameters("@Ds_TipoOperacao").Value = Convert.DBNull
            End If
            If .DtPreDatado <> Nothing Then
                cmd.Parameters("@Dt_PreDatado").Value = .DtPreDatado
            Else
                cmd.Parameters("@Dt_PreDatado").Value = Convert.DBNull
            End If
            If .DtTransacao <> Nothing Then
                cmd.Parameters("@Dt_Transacao").Value = .DtTransacao
            Else
                cmd.Parameters("@Dt_Transacao").Value = Convert.DBNull
            End If
            If .HrTransacaoHost <> Nothing Then
                cmd.Parameters("@Hr_TransacaoHost").Value = .HrTransacaoHost
            Else
                cmd.Parameters("@Hr_TransacaoHost").Value = Convert.DBNull
            End If
            If .HrTransacaoLocal <> Nothing Then
                cmd.Parameters("@Hr_TransacaoLocal").Value = .HrTransacaoLocal
            Else
                cmd.Parameters("@Hr_TransacaoLocal").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NmRede IsNot Nothing Then
                cmd.Parameters("@Nm_Rede").Value = .NmRede
            Else
                cmd.Parameters("@Nm_Rede").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoAutorizacao) Then
                cmd.Parameters("@No_Autorizacao").Value = .NoAutorizacao
            Else
                cmd.Parameters("@No_Autorizacao").Value = Convert.DBNull
            End If
            If .NoIdentificacao <> 0 Then
                cmd.Parameters("@No_Identificacao").Value = .NoIdentificacao
            Else
                cmd.Parameters("@No_Identificacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoLote) Then
                cmd.Parameters("@No_Lote").Value = .NoLote
            Else
                cmd.Parameters("@No_Lote").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoRecebimento) Then
                cmd.Parameters("@No_Recebimento").Value = .NoRecebimento
            Else
                cmd.Parameters("@No_Recebimento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoParcelamento) Then
                cmd.Parameters("@No_TipoParcelamento").Value = .NoTipoParcelamento
            Else
                cmd.Parameters("@No_TipoParcelamento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoTransacao) Then
                cmd.Parameters("@No_TipoTransacao").Value = .NoTipoTransacao
            Else
                cmd.Parameters("@No_TipoTransacao").Value = Convert.DBNull
            End If
            If .NoTransacao IsNot Nothing Then
                cmd.Parameters("@No_Transacao").Value = .NoTransacao
            Else
                cmd.Parameters("@No_Transacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtParcelas) Then
                cmd.Parameters("@Qt_Parcelas").Value = .QtParcelas
            Else
                cmd.Parameters("@Qt_Parcelas").Value = Convert.DBNull
            End If
        End With

        Try
            ' The affected-row count is not checked, so an update that matches no row passes
            ' silently.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch
            Throw
        End Try

    End Sub

#End Region

#Region "[ excluir ]"

    ''' <summary>
    ''' Deletes the record found by the three keys. Unlike the insert and update, these values are
    ''' sent as given, so a zero key is sent as 0 rather than NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsTipoOperacao As String, ByRef NoIdentificacao As Integer) Implements ITecBanDAL._excluir
        Dim cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, DsTipoOperacao, NoIdentificacao)

        ' The parameters already exist on the command, so only their values are set. A Nothing
        ' DsTipoOperacao is not turned into DBNull here.
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        cmd.Parameters("@Ds_TipoOperacao").Value = DsTipoOperacao
        cmd.Parameters("@No_Identificacao").Value = NoIdentificacao

        Try
            ' As with the update, deleting a record that does not exist raises no error.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch
            Throw
        End Try

    End Sub

#End Region

#Region "[ Existe ]"

    ''' <summary>
    ''' Reports whether a record matching the given keys exists by reading the first column of the
    ''' first row. The filter parameters follow the same zero or blank rules as _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsTipoOperacao As String, ByRef NoIdentificacao As Integer) As Boolean Implements ITecBanDAL._existe

        Dim strSQL As String
        strSQL = TecBanDALSQL._existeSQLSelect(CdPessoaUsuaria, DsTipoOperacao, NoIdentificacao)

        Dim sc As New SqlCommand(strSQL, CType(BDados.Conexao, SqlConnection))
        With sc
            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If
            ' A Nothing DsTipoOperacao throws here as well, because Trim is called on it.
            If DsTipoOperacao.Trim <> "" Then
                .Parameters.Add("@DsTipoOperacao", SqlDbType.VarChar)
                .Parameters("@DsTipoOperacao").Value = DsTipoOperacao
            End If
            If NoIdentificacao <> 0 Then
                .Parameters.Add("@NoIdentificacao", SqlDbType.Int)
                .Parameters("@NoIdentificacao").Value = NoIdentificacao
            End If
        End With

        Dim lsRetorno As String
        Try
            ' ExecuteScalar returns Nothing when no row comes back, and CType turns that into a
            ' Nothing string. A numeric result such as 1 becomes "1".
            lsRetorno = CType(sc.ExecuteScalar, String)
            ' Visual Basic compares a Nothing string as equal to String.Empty, so "no row" and an
            ' empty text value both give False.
            If lsRetorno <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sc, ex), ex)
        Catch
            Throw
        End Try

    End Function

#End Region

#Region "[ Identificador ]"

    ''' <summary>
    ''' Returns the single integer produced by the identifier query, which takes no parameters.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITecBanDAL._consultarIdentificador

        Dim strSQL As String
        strSQL = TecBanDALSQL._consultarSQLSelectIdentificador()

        Dim sc As New SqlCommand(strSQL, CType(BDados.Conexao, SqlConnection))

        Try
            ' If no row comes back, ExecuteScalar returns Nothing, and CType gives 0 as the
            ' result.
            Return CType(sc.ExecuteScalar, Integer)
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sc, ex), ex)
        Catch
            Throw
        End Try

    End Function

#End Region

#Region "[ CheckSumPafEcf ]"

    ''' <summary>
    ''' Reads the stored checksum number for the record matching the keys, returning 0 when the
    ''' value is NULL.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsTipoOperacao As String, ByRef NoIdentificacao As Integer) As Integer Implements ITecBanDAL._obterNoCheckSum

        Dim strSQL As String
        strSQL = TecBanDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, DsTipoOperacao, NoIdentificacao)

        Dim sc As New SqlCommand(strSQL, CType(BDados.Conexao, SqlConnection))
        With sc
            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If
            If DsTipoOperacao.Trim <> "" Then
                .Parameters.Add("@DsTipoOperacao", SqlDbType.VarChar)
                .Parameters("@DsTipoOperacao").Value = DsTipoOperacao
            End If
            If NoIdentificacao <> 0 Then
                .Parameters.Add("@NoIdentificacao", SqlDbType.Int)
                .Parameters("@NoIdentificacao").Value = NoIdentificacao
            End If
        End With

        Try
            ' Each ExecuteScalar call sends the query to the server again. The first call checks
            ' for NULL, so a NULL value returns 0 instead of failing the Integer conversion.
            If IsDBNull(sc.ExecuteScalar) Then Return 0
            ' When no row matches, ExecuteScalar gives Nothing, and CType turns that into 0 as
            ' well.
            Return CType(sc.ExecuteScalar, Integer)
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sc, ex), ex)
        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Runs the per-record checksum update for the record the TecBanBO's three keys identify, using
    ''' the command built by _obterComandoCheckSumDeRegistroPAF.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TecBanBO As TecBanBO) Implements ITecBanDAL._atualizarCheckSumDeRegistroPAF
        Dim cmd As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With TecBanBO
            ' A zero key is sent as NULL, the same as in _incluir.
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' Only Nothing becomes NULL here. Unlike _incluir, an empty DsTipoOperacao is sent as
            ' "".
            If .DsTipoOperacao IsNot Nothing Then
                cmd.Parameters("@Ds_TipoOperacao").Value = .DsTipoOperacao
            Else
                cmd.Parameters("@Ds_TipoOperacao").Value = Convert.DBNull
            End If
            If .NoIdentificacao <> 0 Then
                cmd.Parameters("@No_Identificacao").Value = .NoIdentificacao
            Else
                cmd.Parameters("@No_Identificacao").Value = Convert.DBNull
            End If
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Runs the table-wide checksum update, which takes no parameters, and ignores the affected-row
    ''' count.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ITecBanDAL._atualizarCheckSumDeTabelaPAF

        Dim cmd As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when the table checksum query yields zero, and False for any other value.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ITecBanDAL._validarCheckSumDeTabelaPAF

        Dim strSQL As String
        strSQL = TecBanDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        Dim sc As New SqlCommand(strSQL, CType(BDados.Conexao, SqlConnection))

        Dim validar As Boolean = False
        Try
            ' The Object returned by ExecuteScalar is compared with 0 through late binding. A
            ' numeric 0 gives True, and a non-numeric text result raises a conversion exception
            ' rather than returning False.
            If sc.ExecuteScalar = 0 Then
                validar = True
            End If
            Return validar
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sc, ex), ex)
        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Checks one record's checksum: the record is located by the TecBanBO's three keys, and the
    ''' method returns True only when the query yields zero.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TecBanBO As TecBanBO) As Boolean Implements ITecBanDAL._validarCheckSumDeRegistroPAF

        Dim strSQL As String
        strSQL = TecBanDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        Dim sc As New SqlCommand(strSQL, CType(BDados.Conexao, SqlConnection))
        ' The parameters are declared here, not by a helper, with the same names, types and sizes
        ' as in _obterComandoCheckSumDeRegistroPAF.
        sc.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        sc.Parameters.Add("@Ds_TipoOperacao", SqlDbType.VarChar, 3, "Ds_TipoOperacao")
        sc.Parameters.Add("@No_Identificacao", SqlDbType.Int, 10, "No_Identificacao")

        With TecBanBO
            If .CdPessoaUsuaria <> 0 Then
                sc.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                sc.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' As in _atualizarCheckSumDeRegistroPAF, only Nothing becomes NULL, and an empty
            ' string is sent as "".
            If .DsTipoOperacao IsNot Nothing Then
                sc.Parameters("@Ds_TipoOperacao").Value = .DsTipoOperacao
            Else
                sc.Parameters("@Ds_TipoOperacao").Value = Convert.DBNull
            End If
            If .NoIdentificacao <> 0 Then
                sc.Parameters("@No_Identificacao").Value = .NoIdentificacao
            Else
                sc.Parameters("@No_Identificacao").Value = Convert.DBNull
            End If
        End With


        ' A Boolean starts as False, so any scalar other than zero leaves the result False.
        Dim validar As Boolean
        Try
            If sc.ExecuteScalar = 0 Then
                validar = True
            End If
            Return validar
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sc, ex), ex)
        Catch
            Throw
        End Try

    End Function

#End Region

#Region "[ Auxiliares ]"

    ''' <summary>
    ''' Builds the insert command with one declared parameter per column. The caller then fills all
    ''' the values before executing it.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim strSQL As String
        strSQL = TecBanDALSQL._consultarSQLInsert()

        Dim sc As New SqlCommand(strSQL, CType(conexao, SqlConnection))
        ' The fourth argument sets the source column name, which is used only when the command
        ' runs through a data adapter; here the values are assigned directly.
        sc.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ' For VarChar parameters the size acts as a limit: a longer string value is cut to 3
        ' characters before it is sent.
        sc.Parameters.Add("@Ds_Status", SqlDbType.VarChar, 3, "Ds_Status")
        sc.Parameters.Add("@Ds_TipoOperacao", SqlDbType.VarChar, 3, "Ds_TipoOperacao")
        sc.Parameters.Add("@Dt_PreDatado", SqlDbType.DateTime, 10, "Dt_PreDatado")
        sc.Parameters.Add("@Dt_Transacao", SqlDbType.DateTime, 10, "Dt_Transacao")
        sc.Parameters.Add("@Hr_TransacaoHost", SqlDbType.DateTime, 10, "Hr_TransacaoHost")
        sc.Parameters.Add("@Hr_TransacaoLocal", SqlDbType.DateTime, 10, "Hr_TransacaoLocal")
        sc.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        sc.Parameters.Add("@Nm_Rede", SqlDbType.VarChar, 8, "Nm_Rede")
        sc.Parameters.Add("@No_Autorizacao", SqlDbType.Int, 10, "No_Autorizacao")
        sc.Parameters.Add("@No_Identificacao", SqlDbType.Int, 10, "No_Identificacao")
        sc.Parameters.Add("@No_Lote", SqlDbType.Int, 10, "No_Lote")
        sc.Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")
        sc.Parameters.Add("@No_TipoParcelamento", SqlDbType.Int, 10, "No_TipoParcelamento")
        sc.Parameters.Add("@No_TipoTransacao", SqlDbType.Int, 10, "No_TipoTransacao")
        ' @No_Transacao allows 12 characters, and @Nm_Rede above allows 8. Longer values are cut
        ' to that length.
        sc.Parameters.Add("@No_Transacao", SqlDbType.VarChar, 12, "No_Transacao")
        sc.Parameters.Add("@Qt_Parcelas", SqlDbType.Int, 10, "Qt_Parcelas")

        Return sc
    End Function

    ''' <summary>
    ''' Builds the update command. Its parameter set matches _consultarComandoIncluir exactly, so
    ''' _alterar can fill it with the same assignments as _incluir.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim strSQL As String
        strSQL = TecBanDALSQL._consultarSQLUpdate()

        Dim sc As New SqlCommand(strSQL, CType(conexao, SqlConnection))
        sc.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        sc.Parameters.Add("@Ds_Status", SqlDbType.VarChar, 3, "Ds_Status")
        sc.Parameters.Add("@Ds_TipoOperacao", SqlDbType.VarChar, 3, "Ds_TipoOperacao")
        sc.Parameters.Add("@Dt_PreDatado", SqlDbType.DateTime, 10, "Dt_PreDatado")
        sc.Parameters.Add("@Dt_Transacao", SqlDbType.DateTime, 10, "Dt_Transacao")
        sc.Parameters.Add("@Hr_TransacaoHost", SqlDbType.DateTime, 10, "Hr_TransacaoHost")
        sc.Parameters.Add("@Hr_TransacaoLocal", SqlDbType.DateTime, 10, "Hr_TransacaoLocal")
        sc.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        sc.Parameters.Add("@Nm_Rede", SqlDbType.VarChar, 8, "Nm_Rede")
        sc.Parameters.Add("@No_Autorizacao", SqlDbType.Int, 10, "No_Autorizacao")
        sc.Parameters.Add("@No_Identificacao", SqlDbType.Int, 10, "No_Identificacao")
        sc.Parameters.Add("@No_Lote", SqlDbType.Int, 10, "No_Lote")
        sc.Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")
        sc.Parameters.Add("@No_TipoParcelamento", SqlDbType.Int, 10, "No_TipoParcelamento")
        sc.Parameters.Add("@No_TipoTransacao", SqlDbType.Int, 10, "No_TipoTransacao")
        sc.Parameters.Add("@No_Transacao", SqlDbType.VarChar, 12, "No_Transacao")
        sc.Parameters.Add("@Qt_Parcelas", SqlDbType.Int, 10, "Qt_Parcelas")

        Return sc
    End Function

    ''' <summary>
    ''' Builds the delete command with the three key parameters declared but no values; _excluir
    ''' assigns the values.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef DsTipoOperacao As String, ByRef NoIdentificacao As Integer) As DbCommand
        Dim strSQL As String
        strSQL = TecBanDALSQL._consultarSQLDelete()

        Dim sc As New SqlCommand(strSQL, CType(conexao, SqlConnection))
        sc.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        sc.Parameters.Add("@Ds_TipoOperacao", SqlDbType.VarChar, 3, "Ds_TipoOperacao")
        sc.Parameters.Add("@No_Identificacao", SqlDbType.Int, 10, "No_Identificacao")

        Return sc
    End Function

    ''' <summary>
    ''' Builds the per-record checksum update command, declaring the same three key parameters used
    ''' by the delete and validation commands.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim strSQL As String
        strSQL = TecBanDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        Dim sc As New SqlCommand(strSQL, CType(conexao, SqlConnection))
        sc.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        sc.Parameters.Add("@Ds_TipoOperacao", SqlDbType.VarChar, 3, "Ds_TipoOperacao")
        sc.Parameters.Add("@No_Identificacao", SqlDbType.Int, 10, "No_Identificacao")

        Return sc
    End Function

    ''' <summary>
    ''' Builds the parameterless command for the table-wide checksum update.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim strSQL As String
        strSQL = TecBanDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        Dim sc As New SqlCommand(strSQL, CType(conexao, SqlConnection))
        Return sc
    End Function
#End Region

End Class
