' Implements the loyalty-account data access contract against SQL Server by pairing SQL text from
' ContaFidelidadeDALSQL with SqlCommand objects bound to the caller's BancoDeDados connection.
' Read methods build a command, attach typed parameters only for the filters supplied, and return
' a reader or a scalar. Write methods get a prepared command from one of the private
' _consultarComando builders and fill its parameters from a ContaFidelidadeBO. No connection is
' opened or closed here, so the caller must supply an open connection and manage its lifetime.
' Every database call wraps SqlException in ExecuteSqlException.
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.SqlClient
Imports System.Data.Common

Public Class ContaFidelidadeDALSqlServer
    Implements IContaFidelidadeDAL

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdClienteFidelidade As Int32 = 0, Optional ByVal CdContaFidelidade As Int32 = 0, Optional ByVal CdVeiculo As String = "", Optional ByVal NoTipoContaFidelidade As Int32 = 0) As System.Data.Common.DbDataReader Implements IContaFidelidadeDAL._consultar
        Dim CmdSQL As String
        Dim DbCmd As System.Data.SqlClient.SqlCommand
        Dim DbReader As System.Data.SqlClient.SqlDataReader
        CmdSQL = ContaFidelidadeDALSQL._consultarSQLSelect(CdClienteFidelidade, CdContaFidelidade, CdVeiculo, NoTipoContaFidelidade)
        DbCmd = New System.Data.SqlClient.SqlCommand(CmdSQL, BDados.Conexao)
        If CdClienteFidelidade <> 0 Then
            With DbCmd
                .Parameters.Add("@CdClienteFidelidade", SqlDbType.Int)
                .Parameters("@CdClienteFidelidade").Value = CdClienteFidelidade
            End With
        End If
        If CdContaFidelidade <> 0 Then
            With DbCmd
                .Parameters.Add("@CdContaFidelidade", SqlDbType.Int)
                .Parameters("@CdContaFidelidade").Value = CdContaFidelidade
            End With
        End If
        ' A whitespace-only code counts as no filter, but a non-blank code is bound untrimmed, so
        ' surrounding spaces reach the query.
        If CdVeiculo.Trim <> "" Then
            With DbCmd
                .Parameters.Add("@CdVeiculo", SqlDbType.VarChar)
                .Parameters("@CdVeiculo").Value = CdVeiculo
            End With
        End If
        If NoTipoContaFidelidade <> 0 Then
            With DbCmd
                .Parameters.Add("@NoTipoContaFidelidade", SqlDbType.Int)
                .Parameters("@NoTipoContaFidelidade").Value = NoTipoContaFidelidade
            End With
        End If
        Try
            ' The open reader goes back to the caller, who owns it and must close it. While it is
            ' open, the shared connection cannot run another command unless multiple active result
            ' sets are enabled.
            DbReader = DbCmd.ExecuteReader
            Return DbReader
        Catch Ex As SqlException
            ' The wrapper's message is built from the command and the SQL error, and the original
            ' SqlException is kept as the inner exception.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(DbCmd, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function

    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdContaFidelidade As Int32) As System.Data.Common.DbDataReader Implements IContaFidelidadeDAL._obter
        Dim CmdSQL As String
        Dim DbCmd As System.Data.SqlClient.SqlCommand
        Dim DbReader As System.Data.SqlClient.SqlDataReader
        CmdSQL = ContaFidelidadeDALSQL._obterSQLSelect(CdContaFidelidade)
        DbCmd = New System.Data.SqlClient.SqlCommand(CmdSQL, BDados.Conexao)
        If CdContaFidelidade <> 0 Then
            With DbCmd
                .Parameters.Add("@CdContaFidelidade", SqlDbType.Int)
                .Parameters("@CdContaFidelidade").Value = CdContaFidelidade
            End With
        End If
        Try
            DbReader = DbCmd.ExecuteReader
            Return DbReader
        Catch Ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(DbCmd, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts an account using the command from _consultarComandoIncluir. Zero numeric codes and a
    ''' Nothing vehicle code are sent as database NULL, so CdContaFidelidade = 0 is stored as NULL
    ''' rather than 0, while an empty vehicle string is still sent as an empty string.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ContaFidelidadeBO As ContaFidelidadeBO) Implements IContaFidelidadeDAL._incluir
        Dim DbCmd As System.Data.Common.DbCommand
        DbCmd = _consultarComandoIncluir(BDados.Conexao)
        With ContaFidelidadeBO
            If .CdClienteFidelidade <> 0 Then
                DbCmd.Parameters("@Cd_ClienteFidelidade").Value = .CdClienteFidelidade
            Else
                DbCmd.Parameters("@Cd_ClienteFidelidade").Value = Convert.DBNull
            End If
            If .CdContaFidelidade <> 0 Then
                DbCmd.Parameters("@Cd_ContaFidelidade").Value = .CdContaFidelidade
            Else
                DbCmd.Parameters("@Cd_ContaFidelidade").Value = Convert.DBNull
            End If
            If .CdVeiculo IsNot Nothing Then
                DbCmd.Parameters("@Cd_Veiculo").Value = .CdVeiculo
            Else
                DbCmd.Parameters("@Cd_Veiculo").Value = Convert.DBNull
            End If
            ' The last two fields are passed through unless they hold DBNull, in which case DBNull
            ' is sent explicitly.
            If Not IsDBNull(.NoTipoContaFidelidade) Then
                DbCmd.Parameters("@No_TipoContaFidelidade").Value = .NoTipoContaFidelidade
            Else
                DbCmd.Parameters("@No_TipoContaFidelidade").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                DbCmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                DbCmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
        End With
        Try
            DbCmd.ExecuteNonQuery()
        Catch Ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(DbCmd, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub

    ''' <summary>
    ''' Updates an account with the same value mapping as _incluir, including zero-to-NULL for the
    ''' key. Both builders declare the same five parameters, so a new column must be added to both
    ''' the builders and both fill blocks.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ContaFidelidadeBO As ContaFidelidadeBO) Implements IContaFidelidadeDAL._alterar
        Dim DbCmd As System.Data.Common.DbCommand
        DbCmd = _consultarComandoAtualizar(BDados.Conexao)
        With ContaFidelidadeBO
            If .CdClienteFidelidade <> 0 Then
                DbCmd.Parameters("@Cd_ClienteFidelidade").Value = .CdClienteFidelidade
            Else
                DbCmd.Parameters("@Cd_ClienteFidelidade").Value = Convert.DBNull
            End If
            If .CdContaFidelidade <> 0 Then
                DbCmd.Parameters("@Cd_ContaFidelidade").Value = .CdContaFidelidade
            Else
                DbCmd.Parameters("@Cd_ContaFidelidade").Value = Convert.DBNull
            End If
            If .CdVeiculo IsNot Nothing Then
                DbCmd.Parameters("@Cd_Veiculo").Value = .CdVeiculo
            Else
                DbCmd.Parameters("@Cd_Veiculo").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoContaFidelidade) Then
                DbCmd.Parameters("@No_TipoContaFidelidade").Value = .NoTipoContaFidelidade
            Else
                DbCmd.Parameters("@No_TipoContaFidelidade").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                DbCmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                DbCmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
        End With
        Try
            DbCmd.ExecuteNonQuery()
        Catch Ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(DbCmd, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by key. The value is bound unconditionally, so unlike the read methods a zero key is
    ''' sent as 0 rather than left unbound.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdContaFidelidade As Int32) Implements IContaFidelidadeDAL._excluir
        Dim DbCmd As System.Data.Common.DbCommand
        DbCmd = _consultarComandoExcluir(BDados.Conexao, CdContaFidelidade)
        DbCmd.Parameters("@Cd_ContaFidelidade").Value = CdContaFidelidade
        Try
            DbCmd.ExecuteNonQuery()
        Catch Ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(DbCmd, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the existence query yields a non-empty text value. With no matching row,
    ''' ExecuteScalar returns Nothing, which VB string comparison treats as equal to String.Empty,
    ''' so the result is False.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdContaFidelidade As Int32) As Boolean Implements IContaFidelidadeDAL._existe
        Dim CmdSQL As String
        Dim DbCmd As System.Data.SqlClient.SqlCommand
        Dim Result As String
        CmdSQL = ContaFidelidadeDALSQL._existeSQLSelect(CdContaFidelidade)
        DbCmd = New System.Data.SqlClient.SqlCommand(CmdSQL, BDados.Conexao)
        If CdContaFidelidade <> 0 Then
            With DbCmd
                .Parameters.Add("@CdContaFidelidade", SqlDbType.Int)
                .Parameters("@CdContaFidelidade").Value = CdContaFidelidade
            End With
        End If
        Try
            Result = CType(DbCmd.ExecuteScalar, String)
            If Result <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch Ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(DbCmd, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the identifier query's scalar as an Int32. A query with no rows yields Nothing,
    ''' which CType turns into 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements IContaFidelidadeDAL._consultarIdentificador
        Dim CmdSQL As String
        Dim DbCmd As System.Data.SqlClient.SqlCommand
        CmdSQL = ContaFidelidadeDALSQL._consultarSQLSelectIdentificador()
        DbCmd = New System.Data.SqlClient.SqlCommand(CmdSQL, BDados.Conexao)
        Try
            Return CType(DbCmd.ExecuteScalar, Int32)
        Catch Ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(DbCmd, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored checksum for an account and maps a NULL result to 0. A missing row gives
    ''' Nothing rather than DBNull, and CType also converts that to 0.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdContaFidelidade As Int32) As Int32 Implements IContaFidelidadeDAL._obterNoCheckSum
        Dim CmdSQL As String
        Dim DbCmd As System.Data.SqlClient.SqlCommand
        CmdSQL = ContaFidelidadeDALSQL._obterNoCheckSumSQLSelect(CdContaFidelidade)
        DbCmd = New System.Data.SqlClient.SqlCommand(CmdSQL, BDados.Conexao)
        If CdContaFidelidade <> 0 Then
            With DbCmd
                .Parameters.Add("@CdContaFidelidade", SqlDbType.Int)
                .Parameters("@CdContaFidelidade").Value = CdContaFidelidade
            End With
        End If
        Try
            If IsDBNull(DbCmd.ExecuteScalar) Then
                Return 0
            Else
                Return CType(DbCmd.ExecuteScalar, Int32)
            End If
        Catch Ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(DbCmd, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function

    ''' <summary>
    ''' Declares all five insert parameters up front, each with its SQL type, size and source
    ''' column. _incluir looks them up by these exact names, so renaming one here needs the same
    ''' change there.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim CmdSQL As String
        Dim DbCmd As System.Data.SqlClient.SqlCommand
        CmdSQL = ContaFidelidadeDALSQL._consultarSQLInsert
        DbCmd = New System.Data.SqlClient.SqlCommand(CmdSQL, conexao)
        With DbCmd
            .Parameters.Add("@Cd_ClienteFidelidade", SqlDbType.Int, 10, "Cd_ClienteFidelidade")
            .Parameters.Add("@Cd_ContaFidelidade", SqlDbType.Int, 10, "Cd_ContaFidelidade")
            ' The vehicle code is declared as VarChar of size 8, so a longer value bound later is
            ' cut to 8 characters when sent.
            .Parameters.Add("@Cd_Veiculo", SqlDbType.VarChar, 8, "Cd_Veiculo")
            .Parameters.Add("@No_TipoContaFidelidade", SqlDbType.Int, 10, "No_TipoContaFidelidade")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        End With
        Return DbCmd
    End Function

    ''' <summary>
    ''' Builds the same parameters as _consultarComandoIncluir but uses the UPDATE text, and
    ''' _alterar fills them by the same names.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim CmdSQL As String
        Dim DbCmd As System.Data.SqlClient.SqlCommand
        CmdSQL = ContaFidelidadeDALSQL._consultarSQLUpdate
        DbCmd = New System.Data.SqlClient.SqlCommand(CmdSQL, conexao)
        With DbCmd
            .Parameters.Add("@Cd_ClienteFidelidade", SqlDbType.Int, 10, "Cd_ClienteFidelidade")
            .Parameters.Add("@Cd_ContaFidelidade", SqlDbType.Int, 10, "Cd_ContaFidelidade")
            .Parameters.Add("@Cd_Veiculo", SqlDbType.VarChar, 8, "Cd_Veiculo")
            .Parameters.Add("@No_TipoContaFidelidade", SqlDbType.Int, 10, "No_TipoContaFidelidade")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        End With
        Return DbCmd
    End Function

    ''' <summary>
    ''' Only the key parameter is declared here, and _excluir sets its value after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdContaFidelidade As Int32) As System.Data.Common.DbCommand
        Dim CmdSQL As String
        Dim DbCmd As System.Data.SqlClient.SqlCommand
        CmdSQL = ContaFidelidadeDALSQL._consultarSQLDelete
        DbCmd = New System.Data.SqlClient.SqlCommand(CmdSQL, conexao)
        With DbCmd
            .Parameters.Add("@Cd_ContaFidelidade", SqlDbType.Int, 10, "Cd_ContaFidelidade")
        End With
        Return DbCmd
    End Function
End Class
