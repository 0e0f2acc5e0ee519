' Provides SQL Server data access for expense-type records: each interface method builds a
' SqlCommand on the caller's connection (BDados.Conexao), takes its SQL text from
' TipoDespesaDALSQL, binds values from a code or a TipoDespesaBO, and runs it. Reads hand back a
' live DbDataReader, a scalar converted to Integer, or a Boolean; writes use ExecuteNonQuery.
' Insert, update, delete and the PAF record checksum write get their commands from the private
' builders at the end, which declare typed parameters that the callers then fill by name. Every
' SqlException is rethrown as ExecuteSqlException with a message built by
' ParaString.MergeSqlEParametro from the command and the exception. The class keeps no fields, so
' the connection's open state belongs entirely to BancoDeDados.
Option Explicit On
Option Strict Off
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.Common

Imports BriviLio.Valor.Comum
Public Class TipoDespesaDALSqlServer
    Implements ITipoDespesaDAL

#Region "Consultar"

    ''' <summary>
    ''' Returns an open reader over the rows selected by the SQL that TipoDespesaDALSQL builds for
    ''' the given code. CdDespesa is optional and defaults to Nothing, which for an Integer is 0.
    ''' BDados.Conexao must be a SqlConnection, or the DirectCast throws InvalidCastException.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdDespesa As Integer = Nothing) As System.Data.Common.DbDataReader Implements ITipoDespesaDAL._consultar
        Dim SQL As String = TipoDespesaDALSQL._consultarSQLSelect(CdDespesa)
        Dim cmdTipoDespesaDAL As New SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        ' Comparing an Integer with Nothing is a test against 0, so @CdDespesa is added only for a
        ' nonzero code. For code 0 the command runs with no parameters at all, and the SQL text
        ' must not refer to @CdDespesa in that case.
        If CdDespesa <> Nothing Then
            With cmdTipoDespesaDAL
                .Parameters.Add("@CdDespesa", SqlDbType.Int)
                .Parameters("@CdDespesa").Value = CdDespesa
            End With
        End If

        Try
            Dim drTipoDespesaDAL As SqlClient.SqlDataReader
            ' The reader is returned still open and keeps the connection busy, so the caller must
            ' close it before running another command on the same connection.
            drTipoDespesaDAL = cmdTipoDespesaDAL.ExecuteReader
            Return drTipoDespesaDAL

        Catch sqlEx As SqlClient.SqlException
            ' Only SQL errors are wrapped, keeping the original as the inner exception; any other
            ' exception is passed on to the caller unwrapped.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdTipoDespesaDAL, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Obter"
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdDespesa As Integer) As DbDataReader Implements ITipoDespesaDAL._obter
        Dim SQL As String = TipoDespesaDALSQL._obterSQLSelect(CdDespesa)
        Dim cmdTipoDespesaDAL As New SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        If CdDespesa <> Nothing Then
            With cmdTipoDespesaDAL
                .Parameters.Add("@CdDespesa", SqlDbType.Int)
                .Parameters("@CdDespesa").Value = CdDespesa
            End With
        End If

        Try
            Dim drTipoDespesaDAL As SqlClient.SqlDataReader
            drTipoDespesaDAL = cmdTipoDespesaDAL.ExecuteReader
            Return drTipoDespesaDAL

        Catch sqlEx As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdTipoDespesaDAL, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Incluir"
    ''' <summary>
    ''' Inserts one expense type. The command arrives with every parameter already declared, so each
    ''' branch below only sets a Value, and the names must match those in _consultarComandoIncluir
    ''' exactly or the indexer throws IndexOutOfRangeException.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoDespesaBO As TipoDespesaBO) Implements ITipoDespesaDAL._incluir
        Dim cmdTipoDespesaDAL As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With TipoDespesaBO
            ' A code of 0 is stored as NULL rather than 0. For example, a new TipoDespesaBO with
            ' CdDespesa = 0 reaches the INSERT with @Cd_Despesa = DBNull.
            If (.CdDespesa <> Nothing) Then
                cmdTipoDespesaDAL.Parameters("@Cd_Despesa").Value = .CdDespesa
            Else
                cmdTipoDespesaDAL.Parameters("@Cd_Despesa").Value = Convert.DBNull
            End If
            ' The flag and rate properties go through IsDBNull, so they fall back to NULL only
            ' when they actually hold DBNull.Value. An ordinary False or 0 is sent as is.
            If Not IsDBNull(.FlDigFornecedor) Then
                cmdTipoDespesaDAL.Parameters("@Fl_DigFornecedor").Value = .FlDigFornecedor
            Else
                cmdTipoDespesaDAL.Parameters("@Fl_DigFornecedor").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlDigNotaFiscal) Then
                cmdTipoDespesaDAL.Parameters("@Fl_DigNotaFiscal").Value = .FlDigNotaFiscal
            Else
                cmdTipoDespesaDAL.Parameters("@Fl_DigNotaFiscal").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlHabContaPagar) Then
                cmdTipoDespesaDAL.Parameters("@Fl_HabContaPagar").Value = .FlHabContaPagar
            Else
                cmdTipoDespesaDAL.Parameters("@Fl_HabContaPagar").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlHabLanBan) Then
                cmdTipoDespesaDAL.Parameters("@Fl_HabLanBan").Value = .FlHabLanBan
            Else
                cmdTipoDespesaDAL.Parameters("@Fl_HabLanBan").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlHabLanCCFuncionario) Then
                cmdTipoDespesaDAL.Parameters("@Fl_HabLanCCFuncionario").Value = .FlHabLanCCFuncionario
            Else
                cmdTipoDespesaDAL.Parameters("@Fl_HabLanCCFuncionario").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmdTipoDespesaDAL.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmdTipoDespesaDAL.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            ' Text fields become NULL only when the string is Nothing. An empty string "" is sent
            ' as an empty value, not as NULL.
            If (.NmDespesa IsNot Nothing) Then
                cmdTipoDespesaDAL.Parameters("@Nm_Despesa").Value = .NmDespesa
            Else
                cmdTipoDespesaDAL.Parameters("@Nm_Despesa").Value = Convert.DBNull
            End If
            If (.TeHistoricoComplementar IsNot Nothing) Then
                cmdTipoDespesaDAL.Parameters("@Te_HistoricoComplementar").Value = .TeHistoricoComplementar
            Else
                cmdTipoDespesaDAL.Parameters("@Te_HistoricoComplementar").Value = Convert.DBNull
            End If
            If Not IsDBNull(.TxProvisao13) Then
                cmdTipoDespesaDAL.Parameters("@Tx_Provisao13").Value = .TxProvisao13
            Else
                cmdTipoDespesaDAL.Parameters("@Tx_Provisao13").Value = Convert.DBNull
            End If
            If Not IsDBNull(.TxProvisaoFerias) Then
                cmdTipoDespesaDAL.Parameters("@Tx_ProvisaoFerias").Value = .TxProvisaoFerias
            Else
                cmdTipoDespesaDAL.Parameters("@Tx_ProvisaoFerias").Value = Convert.DBNull
            End If
        End With

        ' The insert's row count is discarded, so inserting nothing raises no error here; only an
        ' exception signals failure.
        Try
            cmdTipoDespesaDAL.ExecuteNonQuery()

        Catch _Ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdTipoDespesaDAL, _Ex), _Ex)
        Catch _Ex As Exception
            Throw _Ex
        End Try
    End Sub

#End Region

#Region "Alterar"
    ''' <summary>
    ''' Updates one expense type from TipoDespesaBO and binds the same eleven parameters with the
    ''' same null rules as _incluir. Which row is changed, and whether a zero code mapped to NULL
    ''' can match one, depends on the UPDATE text in TipoDespesaDALSQL._consultarSQLUpdate.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoDespesaBO As TipoDespesaBO) Implements ITipoDespesaDAL._alterar
        Dim cmdTipoDespesaDAL As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        'alimenta parametros do DbCommand
        With TipoDespesaBO
            If (.CdDespesa <> Nothing) Then
                cmdTipoDespesaDAL.Parameters("@Cd_Despesa").Value = .CdDespesa
            Else
                cmdTipoDespesaDAL.Parameters("@Cd_Despesa").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlDigFornecedor) Then
                cmdTipoDespesaDAL.Parameters("@Fl_DigFornecedor").Value = .FlDigFornecedor
            Else
                cmdTipoDespesaDAL.Parameters("@Fl_DigFornecedor").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlDigNotaFiscal) Then
                cmdTipoDespesaDAL.Parameters("@Fl_DigNotaFiscal").Value = .FlDigNotaFiscal
            Else
                cmdTipoDespesaDAL.Parameters("@Fl_DigNotaFiscal").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlHabContaPagar) Then
                cmdTipoDespesaDAL.Parameters("@Fl_HabContaPagar").Value = .FlHabContaPagar
            Else
                cmdTipoDespesaDAL.Parameters("@Fl_HabContaPagar").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlHabLanBan) Then
                cmdTipoDespesaDAL.Parameters("@Fl_HabLanBan").Value = .FlHabLanBan
            Else
                cmdTipoDespesaDAL.Parameters("@Fl_HabLanBan").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlHabLanCCFuncionario) Then
                cmdTipoDespesaDAL.Parameters("@Fl_HabLanCCFuncionario").Value = .FlHabLanCCFuncionario
            Else
                cmdTipoDespesaDAL.Parameters("@Fl_HabLanCCFuncionario").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmdTipoDespesaDAL.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmdTipoDespesaDAL.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If (.NmDespesa IsNot Nothing) Then
                cmdTipoDespesaDAL.Parameters("@Nm_Despesa").Value = .NmDespesa
            Else
                cmdTipoDespesaDAL.Parameters("@Nm_Despesa").Value = Convert.DBNull
            End If
            If (.TeHistoricoComplementar IsNot Nothing) Then
                cmdTipoDespesaDAL.Parameters("@Te_HistoricoComplementar").Value = .TeHistoricoComplementar
            Else
                cmdTipoDespesaDAL.Parameters("@Te_HistoricoComplementar").Value = Convert.DBNull
            End If
            If Not IsDBNull(.TxProvisao13) Then
                cmdTipoDespesaDAL.Parameters("@Tx_Provisao13").Value = .TxProvisao13
            Else
                cmdTipoDespesaDAL.Parameters("@Tx_Provisao13").Value = Convert.DBNull
            End If
            If Not IsDBNull(.TxProvisaoFerias) Then
                cmdTipoDespesaDAL.Parameters("@Tx_ProvisaoFerias").Value = .TxProvisaoFerias
            Else
                cmdTipoDespesaDAL.Parameters("@Tx_ProvisaoFerias").Value = Convert.DBNull
            End If
        End With

        Try
            cmdTipoDespesaDAL.ExecuteNonQuery()

        Catch _Ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdTipoDespesaDAL, _Ex), _Ex)
        Catch _Ex As Exception
            Throw _Ex
        End Try
    End Sub

#End Region

#Region "Excluir"
    ''' <summary>
    ''' Deletes by code. Unlike the insert and update paths, 0 is bound here as the value 0, not as
    ''' NULL. The CdDespesa passed to the command builder is not read there; the value is set only
    ''' in the With block below.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdDespesa As Integer) Implements ITipoDespesaDAL._excluir
        Dim cmdTipoDespesaDAL As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdDespesa)

        With cmdTipoDespesaDAL
            .Parameters("@Cd_Despesa").Value = CdDespesa
        End With

        Try
            cmdTipoDespesaDAL.ExecuteNonQuery()
        Catch sqlEx As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdTipoDespesaDAL, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region
#Region "Existe"
    ''' <summary>
    ''' Reports whether a scalar came back for the given code, using the same "bind only if nonzero"
    ''' rule as the other selects.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdDespesa As Integer) As Boolean Implements ITipoDespesaDAL._existe
        Dim SQL As String = TipoDespesaDALSQL._existeSQLSelect(CdDespesa)
        Dim cmdTipoDespesaDAL As New SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        If CdDespesa <> Nothing Then
            With cmdTipoDespesaDAL
                .Parameters.Add("@CdDespesa", SqlDbType.Int)
                .Parameters("@CdDespesa").Value = CdDespesa
            End With
        End If

        Try
            ' Under Option Strict Off the scalar is implicitly converted to String. If no row
            ' comes back, ExecuteScalar returns Nothing, and VB treats Nothing as equal to
            ' String.Empty, so the result is False. A returned 5 becomes "5" and gives True, and
            ' so does a returned 0, which becomes "0". The test checks only that a non-empty first
            ' value exists, never its size.
            Dim qtd As String = cmdTipoDespesaDAL.ExecuteScalar
            If qtd <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch sqlEx As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdTipoDespesaDAL, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Obter Identificador"

    ''' <summary>
    ''' Runs the identifier query with no parameters and converts the scalar to Integer through
    ''' Option Strict Off. A query that returns no row yields Nothing, which converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITipoDespesaDAL._consultarIdentificador
        Dim SQL As String = TipoDespesaDALSQL._consultarSQLSelectIdentificador()
        Dim sqlCommand As New SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        Try
            Return sqlCommand.ExecuteScalar
        Catch sqlEx As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlCommand, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region


#Region "OBTER CheckSum"

    ''' <summary>
    ''' Returns the stored checksum number for one code, using the usual zero-skips-parameter rule.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdDespesa As Integer) As Integer Implements ITipoDespesaDAL._obterNoCheckSum
        Dim SQL As String = TipoDespesaDALSQL._obterNoCheckSumSQLSelect(CdDespesa)
        Dim sqlCommand As New SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        If CdDespesa <> Nothing Then
            With sqlCommand
                .Parameters.Add("@CdDespesa", SqlDbType.Int)
                .Parameters("@CdDespesa").Value = CdDespesa
            End With
        End If

        Try
            ' The scalar is run twice: the first run only checks for DBNull, which is mapped to 0,
            ' and the second run supplies the value returned. These are two separate round trips,
            ' so the number comes from the second run. If no row comes back, both runs give
            ' Nothing, which is not DBNull and converts to 0 on return.
            If IsDBNull(sqlCommand.ExecuteScalar) = True Then
                Return 0
            Else
                Return sqlCommand.ExecuteScalar
            End If
        Catch sqlEx As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlCommand, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoDespesaBO As TipoDespesaBO) Implements ITipoDespesaDAL._atualizarCheckSumDeRegistroPAF
        Dim cmdTipoDespesaDAL As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With TipoDespesaBO
            If (.CdDespesa <> Nothing) Then
                cmdTipoDespesaDAL.Parameters("@Cd_Despesa").Value = .CdDespesa
            Else
                cmdTipoDespesaDAL.Parameters("@Cd_Despesa").Value = Convert.DBNull
            End If

        End With

        Try
            cmdTipoDespesaDAL.ExecuteNonQuery()

        Catch sqlEx As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdTipoDespesaDAL, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-level checksum update, which takes no parameters. It executes on
    ''' BDados.Conexao like every other method and takes no other connection.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ITipoDespesaDAL._atualizarCheckSumDeTabelaPAF
        Dim cmdTipoDespesaDAL As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            cmdTipoDespesaDAL.ExecuteNonQuery()

        Catch sqlEx As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdTipoDespesaDAL, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the validation scalar compares equal to 0. This comparison is
    ''' late-bound because of Option Strict Off. Any other number gives False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ITipoDespesaDAL._validarCheckSumDeTabelaPAF
        Dim SQL As String = TipoDespesaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim sqlCommand As New SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        Dim validarCheckSum As Boolean = False

        Try
            If sqlCommand.ExecuteScalar = 0 Then
                validarCheckSum = True
            End If
            Return validarCheckSum
        Catch sqlEx As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlCommand, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoDespesaBO As TipoDespesaBO) As Boolean Implements ITipoDespesaDAL._validarCheckSumDeRegistroPAF
        Dim SQL As String = TipoDespesaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim cmdTipoDespesaDAL As New SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        Dim validarCheckSum As Boolean

        cmdTipoDespesaDAL.Parameters.Add("@Cd_Despesa", SqlDbType.Int, 10, "Cd_Despesa")

        With TipoDespesaBO
            If (.CdDespesa <> Nothing) Then
                cmdTipoDespesaDAL.Parameters("@Cd_Despesa").Value = .CdDespesa
            Else
                cmdTipoDespesaDAL.Parameters("@Cd_Despesa").Value = Convert.DBNull
            End If
        End With

        Try
            ' validarCheckSum starts as False because Boolean defaults to False, so only a scalar
            ' equal to 0 turns it True.
            If cmdTipoDespesaDAL.ExecuteScalar = 0 Then
                validarCheckSum = True
            End If
            Return validarCheckSum

        Catch sqlEx As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdTipoDespesaDAL, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region
#Region "Comandos Parametrizados"
    ''' <summary>
    ''' Builds the INSERT command with one typed parameter per column and no values. _incluir fills
    ''' the values afterward. The fourth argument only sets SourceColumn for DataAdapter mapping and
    ''' has no effect when the command is run directly.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = TipoDespesaDALSQL._consultarSQLInsert()
        Dim cmd As New SqlClient.SqlCommand(sql, DirectCast(conexao, SqlClient.SqlConnection))

        cmd.Parameters.Add("@Cd_Despesa", SqlDbType.Int, 10, "Cd_Despesa")
        cmd.Parameters.Add("@Fl_DigFornecedor", SqlDbType.Bit, 6, "Fl_DigFornecedor")
        cmd.Parameters.Add("@Fl_DigNotaFiscal", SqlDbType.Bit, 6, "Fl_DigNotaFiscal")
        cmd.Parameters.Add("@Fl_HabContaPagar", SqlDbType.Bit, 6, "Fl_HabContaPagar")
        cmd.Parameters.Add("@Fl_HabLanBan", SqlDbType.Bit, 6, "Fl_HabLanBan")
        cmd.Parameters.Add("@Fl_HabLanCCFuncionario", SqlDbType.Bit, 6, "Fl_HabLanCCFuncionario")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        ' For a VarChar parameter, Size caps the input: a longer name is cut to 35 characters and
        ' a longer complementary history to 30 before it reaches the server.
        cmd.Parameters.Add("@Nm_Despesa", SqlDbType.VarChar, 35, "Nm_Despesa")
        cmd.Parameters.Add("@Te_HistoricoComplementar", SqlDbType.VarChar, 30, "Te_HistoricoComplementar")
        cmd.Parameters.Add("@Tx_Provisao13", SqlDbType.Decimal, 15, "Tx_Provisao13")
        cmd.Parameters.Add("@Tx_ProvisaoFerias", SqlDbType.Decimal, 15, "Tx_ProvisaoFerias")

        Return cmd
    End Function


    ''' <summary>
    ''' The parameter set is identical to the INSERT's so that _alterar can fill it with the same
    ''' code as _incluir. A change to one list must be made in the other.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = TipoDespesaDALSQL._consultarSQLUpdate()
        Dim cmd As New SqlClient.SqlCommand(sql, DirectCast(conexao, SqlClient.SqlConnection))

        cmd.Parameters.Add("@Cd_Despesa", SqlDbType.Int, 10, "Cd_Despesa")
        cmd.Parameters.Add("@Fl_DigFornecedor", SqlDbType.Bit, 6, "Fl_DigFornecedor")
        cmd.Parameters.Add("@Fl_DigNotaFiscal", SqlDbType.Bit, 6, "Fl_DigNotaFiscal")
        cmd.Parameters.Add("@Fl_HabContaPagar", SqlDbType.Bit, 6, "Fl_HabContaPagar")
        cmd.Parameters.Add("@Fl_HabLanBan", SqlDbType.Bit, 6, "Fl_HabLanBan")
        cmd.Parameters.Add("@Fl_HabLanCCFuncionario", SqlDbType.Bit, 6, "Fl_HabLanCCFuncionario")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Nm_Despesa", SqlDbType.VarChar, 35, "Nm_Despesa")
        cmd.Parameters.Add("@Te_HistoricoComplementar", SqlDbType.VarChar, 30, "Te_HistoricoComplementar")
        cmd.Parameters.Add("@Tx_Provisao13", SqlDbType.Decimal, 15, "Tx_Provisao13")
        cmd.Parameters.Add("@Tx_ProvisaoFerias", SqlDbType.Decimal, 15, "Tx_ProvisaoFerias")

        Return cmd
    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdDespesa As Integer) As DbCommand
        Dim sql As String = TipoDespesaDALSQL._consultarSQLDelete()
        Dim cmd As New SqlClient.SqlCommand(sql, DirectCast(conexao, SqlClient.SqlConnection))

        cmd.Parameters.Add("@Cd_Despesa", SqlDbType.Int, 10, "Cd_Despesa")

        Return cmd
    End Function

    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = TipoDespesaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim cmd As New SqlClient.SqlCommand(sql, DirectCast(conexao, SqlClient.SqlConnection))

        cmd.Parameters.Add("@Cd_Despesa", SqlDbType.Int, 10, "Cd_Despesa")

        Return cmd
    End Function

    ''' <summary>
    ''' Returns the table checksum update command with no parameters, so its SQL text must not refer
    ''' to any.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = TipoDespesaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim cmd As New SqlClient.SqlCommand(sql, DirectCast(conexao, SqlClient.SqlConnection))

        Return cmd
    End Function


#End Region
End Class
