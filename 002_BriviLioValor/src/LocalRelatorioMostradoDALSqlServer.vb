' Runs SQL Server commands for the LocalRelatorioMostrado table on the connection held by a
' BancoDeDados object. The reading methods pass the same key values both to
' LocalRelatorioMostradoDALSQL for the text and to _adicionarFiltros for the parameters. They then
' either hand back an open reader or read a single value. The writing methods bind the full row
' through _executarComando, or only the three key columns for a delete. Every SqlException is
' rethrown as ExecuteSqlException, with a message that ParaString.MergeSqlEParametro builds from
' the command and the error.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' SQL Server implementation of ILocalRelatorioMostradoDAL. The SQL text comes from
''' LocalRelatorioMostradoDALSQL, and every command runs on BDados.Conexao. The selects bind
''' @CdPessoaUsuaria, @CdRelatorio and @DsLocalRelatorio; insert, update and delete bind the
''' column names with underscores.
''' </summary>
Public Class LocalRelatorioMostradoDALSqlServer
    Implements ILocalRelatorioMostradoDAL

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdRelatorio As Integer = 0,
                                Optional ByVal DsLocalRelatorio As String = "") As System.Data.Common.DbDataReader Implements ILocalRelatorioMostradoDAL._consultar
        ' The caller owns the returned reader and must close it before running another command on
        ' the same connection, unless that connection allows multiple active result sets.
        ' DsLocalRelatorio must not be Nothing, because _adicionarFiltros calls Trim on it.
        Dim _sqlComm As New SqlCommand(LocalRelatorioMostradoDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdRelatorio, DsLocalRelatorio), BDados.Conexao)
        _adicionarFiltros(_sqlComm, CdPessoaUsuaria, CdRelatorio, DsLocalRelatorio)
        Return _executarLeitor(_sqlComm)
    End Function

    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRelatorio As Integer, ByRef DsLocalRelatorio As String) As System.Data.Common.DbDataReader Implements ILocalRelatorioMostradoDAL._obter
        Dim _sqlComm As New SqlCommand(LocalRelatorioMostradoDALSQL._obterSQLSelect(CdPessoaUsuaria, CdRelatorio, DsLocalRelatorio), BDados.Conexao)
        _adicionarFiltros(_sqlComm, CdPessoaUsuaria, CdRelatorio, DsLocalRelatorio)
        Return _executarLeitor(_sqlComm)
    End Function

    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRelatorio As Integer, ByRef DsLocalRelatorio As String) As Boolean Implements ILocalRelatorioMostradoDAL._existe
        Dim _sqlComm As New SqlCommand(LocalRelatorioMostradoDALSQL._existeSQLSelect(CdPessoaUsuaria, CdRelatorio, DsLocalRelatorio), BDados.Conexao)
        _adicionarFiltros(_sqlComm, CdPessoaUsuaria, CdRelatorio, DsLocalRelatorio)
        Try
            ' Only the first row is read, and Using closes the reader as the method returns, so
            ' the connection is free again for the caller.
            Using _leitor As SqlDataReader = _sqlComm.ExecuteReader()
                Return _leitor.Read()
            End Using
        Catch eSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_sqlComm, eSql), eSql)
        End Try
    End Function

    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRelatorio As Integer, ByRef DsLocalRelatorio As String) As Integer Implements ILocalRelatorioMostradoDAL._obterNoCheckSum
        Dim _sqlComm As New SqlCommand(LocalRelatorioMostradoDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdRelatorio, DsLocalRelatorio), BDados.Conexao)
        _adicionarFiltros(_sqlComm, CdPessoaUsuaria, CdRelatorio, DsLocalRelatorio)
        Try
            ' No matching row gives Nothing, which CInt turns into 0.
            Return CInt(_sqlComm.ExecuteScalar())
        Catch eSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_sqlComm, eSql), eSql)
        End Try
    End Function

    ''' <summary>
    ''' The table is keyed by CdPessoaUsuaria, CdRelatorio and DsLocalRelatorio together and has no
    ''' sequence, so there is no identifier to hand out: 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ILocalRelatorioMostradoDAL._consultarIdentificador
        Dim _sql As String = LocalRelatorioMostradoDALSQL._consultarSQLSelectIdentificador()
        ' With empty text the database is never contacted. Otherwise the result is the first
        ' column of the first row, and 0 if there is none.
        If _sql.Trim() = "" Then Return 0
        Dim _sqlComm As New SqlCommand(_sql, BDados.Conexao)
        Try
            Return CInt(_sqlComm.ExecuteScalar())
        Catch eSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_sqlComm, eSql), eSql)
        End Try
    End Function

    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef LocalRelatorioMostradoBO As LocalRelatorioMostradoBO) Implements ILocalRelatorioMostradoDAL._incluir
        ' Insert and update share one binder, so both texts must name the same six parameters.
        _executarComando(New SqlCommand(LocalRelatorioMostradoDALSQL._consultarSQLInsert(), BDados.Conexao), LocalRelatorioMostradoBO)
    End Sub

    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef LocalRelatorioMostradoBO As LocalRelatorioMostradoBO) Implements ILocalRelatorioMostradoDAL._alterar
        _executarComando(New SqlCommand(LocalRelatorioMostradoDALSQL._consultarSQLUpdate(), BDados.Conexao), LocalRelatorioMostradoBO)
    End Sub

    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRelatorio As Integer, ByRef DsLocalRelatorio As String) Implements ILocalRelatorioMostradoDAL._excluir
        Dim _sqlComm As New SqlCommand(LocalRelatorioMostradoDALSQL._consultarSQLDelete(), BDados.Conexao)
        ' All three key values are always bound here, unlike the selects, so a zero code or a
        ' blank location is matched literally rather than dropped.
        _sqlComm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int).Value = CdPessoaUsuaria
        _sqlComm.Parameters.Add("@Cd_Relatorio", SqlDbType.Int).Value = CdRelatorio
        _sqlComm.Parameters.Add("@Ds_LocalRelatorio", SqlDbType.VarChar).Value = DsLocalRelatorio
        Try
            _sqlComm.ExecuteNonQuery()
        Catch eSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_sqlComm, eSql), eSql)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the parameters the select text names: a zero code or a blank location is no filter.
    ''' </summary>
    Private Shared Sub _adicionarFiltros(ByVal Comando As SqlCommand, ByVal CdPessoaUsuaria As Integer, ByVal CdRelatorio As Integer, ByVal DsLocalRelatorio As String)
        ' These conditions must stay in step with the ones the select text uses to write each
        ' filter. If the text names a parameter the command lacks, execution fails.
        If CdPessoaUsuaria <> 0 Then Comando.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int).Value = CdPessoaUsuaria
        If CdRelatorio <> 0 Then Comando.Parameters.Add("@CdRelatorio", SqlDbType.Int).Value = CdRelatorio
        ' Trim makes a whitespace-only location count as no filter. A Nothing location raises
        ' NullReferenceException here.
        If DsLocalRelatorio.Trim() <> "" Then Comando.Parameters.Add("@DsLocalRelatorio", SqlDbType.VarChar).Value = DsLocalRelatorio
    End Sub

    Private Shared Function _executarLeitor(ByVal Comando As SqlCommand) As System.Data.Common.DbDataReader
        Try
            ' The reader is returned open. Only errors raised while executing are wrapped, not
            ' errors raised later while reading.
            Return Comando.ExecuteReader()
        Catch eSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, eSql), eSql)
        End Try
    End Function

    ''' <summary>
    ''' Binds every column of the row (insert and update use the same six names) and runs it.
    ''' </summary>
    Private Shared Sub _executarComando(ByVal Comando As SqlCommand, ByVal LocalRelatorioMostradoBO As LocalRelatorioMostradoBO)
        With LocalRelatorioMostradoBO
            Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int).Value = .CdPessoaUsuaria
            Comando.Parameters.Add("@Cd_Relatorio", SqlDbType.Int).Value = .CdRelatorio
            ' A Nothing string becomes DBNull.Value so the column is written as NULL, because
            ' ADO.NET does not send a parameter whose value is Nothing.
            Comando.Parameters.Add("@Ds_LocalRelatorio", SqlDbType.VarChar).Value = If(.DsLocalRelatorio, CObj(DBNull.Value))
            Comando.Parameters.Add("@Ds_Relatorio", SqlDbType.VarChar).Value = If(.DsRelatorio, CObj(DBNull.Value))
            ' The two flags are bound as Bit from the object's values and are always sent, with no
            ' NULL substitution.
            Comando.Parameters.Add("@Ic_UtilizadoSistema01", SqlDbType.Bit).Value = .IcUtilizadoSistema01
            Comando.Parameters.Add("@Ic_UtilizadoSistema05", SqlDbType.Bit).Value = .IcUtilizadoSistema05
        End With
        Try
            Comando.ExecuteNonQuery()
        Catch eSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, eSql), eSql)
        End Try
    End Sub

End Class
