' Provides SQL Server data access for TipoImportacaoVendaECF records. Each method takes the
' connection held by a BancoDeDados, builds a SqlCommand from SQL text supplied by
' TipoImportacaoVendaECFDALSQL, binds the record code or fields as parameters and runs the
' command. Reads return an open DbDataReader or a scalar. Insert, update and delete go through
' private builders that declare typed parameters and leave the caller to fill in their values.
' Every method turns a SqlException into an ExecuteSqlException, and the connection must already
' be open because the commands run directly on it.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

Public Class TipoImportacaoVendaECFDALSqlServer
    Implements ITipoImportacaoVendaECFDAL

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdTipoImportacaoVendaECF As Integer = 0) As Common.DbDataReader Implements ITipoImportacaoVendaECFDAL._consultar
        Dim strSQL As String = TipoImportacaoVendaECFDALSQL._consultarSQLSelect(CdTipoImportacaoVendaECF)
        Dim cmdSQL As New SqlCommand(strSQL, BDados.Conexao)
        If CdTipoImportacaoVendaECF <> 0 Then
            With cmdSQL
                .Parameters.Add("@CdTipoImportacaoVendaECF", SqlDbType.Int)
                .Parameters("@CdTipoImportacaoVendaECF").Value = CdTipoImportacaoVendaECF
            End With
        End If
        Try
            Return cmdSQL.ExecuteReader
        Catch excecaoSql As SqlException
            ' MergeSqlEParametro combines the command's parameters with the SQL error to form the
            ' message, and the original SqlException is kept as the inner exception.
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdSQL, excecaoSql), excecaoSql)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function
    ''' <summary>
    ''' Follows the same pattern as _consultar, using _obterSQLSelect; the ByRef code is read but
    ''' never changed.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdTipoImportacaoVendaECF As Integer) As Common.DbDataReader Implements ITipoImportacaoVendaECFDAL._obter
        Dim strSQL As String = TipoImportacaoVendaECFDALSQL._obterSQLSelect(CdTipoImportacaoVendaECF)
        Dim cmdSQL As New SqlCommand(strSQL, BDados.Conexao)
        If CdTipoImportacaoVendaECF <> 0 Then
            With cmdSQL
                .Parameters.Add("@CdTipoImportacaoVendaECF", SqlDbType.Int)
                .Parameters("@CdTipoImportacaoVendaECF").Value = CdTipoImportacaoVendaECF
            End With
        End If
        Try
            Return cmdSQL.ExecuteReader
        Catch excecaoSql As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdSQL, excecaoSql), excecaoSql)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function


    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoImportacaoVendaECFBO As TipoImportacaoVendaECFBO) Implements ITipoImportacaoVendaECFDAL._incluir
        ' The builder has already declared the three parameters, so only their values are set
        ' here. These names use underscores (@Cd_TipoImportacaoVendaECF), unlike the parameters in
        ' the select methods.
        Dim cmdSQL As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With TipoImportacaoVendaECFBO
            ' A code of 0 is sent as DBNull, not 0. For example, a BO with
            ' CdTipoImportacaoVendaECF = 0 inserts a NULL code.
            If .CdTipoImportacaoVendaECF <> 0 Then
                cmdSQL.Parameters("@Cd_TipoImportacaoVendaECF").Value = .CdTipoImportacaoVendaECF
            Else
                cmdSQL.Parameters("@Cd_TipoImportacaoVendaECF").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmdSQL.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmdSQL.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            ' A Nothing name becomes DBNull. Any other name goes into the VarChar parameter
            ' declared with length 40.
            If Not .NmImportacaoVendaECF Is Nothing Then
                cmdSQL.Parameters("@Nm_ImportacaoVendaECF").Value = .NmImportacaoVendaECF
            Else
                cmdSQL.Parameters("@Nm_ImportacaoVendaECF").Value = Convert.DBNull
            End If
        End With
        Try
            cmdSQL.ExecuteNonQuery()
        Catch excecaoSql As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdSQL, excecaoSql), excecaoSql)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Sub
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoImportacaoVendaECFBO As TipoImportacaoVendaECFBO) Implements ITipoImportacaoVendaECFDAL._alterar
        ' Binds the same three values with the same null rules as _incluir; only the SQL text,
        ' which comes from _consultarSQLUpdate, differs.
        Dim cmdSQL As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With TipoImportacaoVendaECFBO
            If .CdTipoImportacaoVendaECF <> 0 Then
                cmdSQL.Parameters("@Cd_TipoImportacaoVendaECF").Value = .CdTipoImportacaoVendaECF
            Else
                cmdSQL.Parameters("@Cd_TipoImportacaoVendaECF").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmdSQL.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmdSQL.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not .NmImportacaoVendaECF Is Nothing Then
                cmdSQL.Parameters("@Nm_ImportacaoVendaECF").Value = .NmImportacaoVendaECF
            Else
                cmdSQL.Parameters("@Nm_ImportacaoVendaECF").Value = Convert.DBNull
            End If
        End With
        Try
            cmdSQL.ExecuteNonQuery()
        Catch excecaoSql As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdSQL, excecaoSql), excecaoSql)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Sub
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdTipoImportacaoVendaECF As Integer) Implements ITipoImportacaoVendaECFDAL._excluir
        ' The builder receives the code but does not use it; the value is bound on the next line.
        ' Unlike the other methods, a code of 0 is sent as 0, not as NULL or as an omitted
        ' parameter.
        Dim cmdSQL As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdTipoImportacaoVendaECF)
        cmdSQL.Parameters("@Cd_TipoImportacaoVendaECF").Value = CdTipoImportacaoVendaECF
        Try
            cmdSQL.ExecuteNonQuery()
        Catch excecaoSql As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdSQL, excecaoSql), excecaoSql)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Sub

    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdTipoImportacaoVendaECF As Integer) As Boolean Implements ITipoImportacaoVendaECFDAL._existe
        Dim strSQL As String = TipoImportacaoVendaECFDALSQL._existeSQLSelect(CdTipoImportacaoVendaECF)
        Dim cmdSQL As New SqlCommand(strSQL, BDados.Conexao)
        If CdTipoImportacaoVendaECF <> 0 Then
            With cmdSQL
                .Parameters.Add("@CdTipoImportacaoVendaECF", SqlDbType.Int)
                .Parameters("@CdTipoImportacaoVendaECF").Value = CdTipoImportacaoVendaECF
            End With
        End If
        Dim strResultado As String
        Try
            ' ExecuteScalar returns Nothing when the query yields no row. Assigned to a String it
            ' stays Nothing, and VB compares Nothing as equal to String.Empty, so that case
            ' returns False. Any non-empty scalar, such as 1 becoming "1", returns True.
            strResultado = cmdSQL.ExecuteScalar()
            If Not strResultado = String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch excecaoSql As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdSQL, excecaoSql), excecaoSql)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITipoImportacaoVendaECFDAL._consultarIdentificador
        Dim strSQL As String = TipoImportacaoVendaECFDALSQL._consultarSQLSelectIdentificador()
        Dim cmdSQL As New SqlCommand(strSQL, BDados.Conexao)
        Try
            ' CInt turns a Nothing scalar (no row) into 0.
            Return CInt(cmdSQL.ExecuteScalar())
        Catch excecaoSql As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdSQL, excecaoSql), excecaoSql)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function

    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdTipoImportacaoVendaECF As Integer) As Integer Implements ITipoImportacaoVendaECFDAL._obterNoCheckSum
        Dim strSQL As String = TipoImportacaoVendaECFDALSQL._obterNoCheckSumSQLSelect(CdTipoImportacaoVendaECF)
        Dim cmdSQL As New SqlCommand(strSQL, BDados.Conexao)
        If CdTipoImportacaoVendaECF <> 0 Then
            With cmdSQL
                .Parameters.Add("@CdTipoImportacaoVendaECF", SqlDbType.Int)
                .Parameters("@CdTipoImportacaoVendaECF").Value = CdTipoImportacaoVendaECF
            End With
        End If
        Try
            ' The scalar query runs once to test for DBNull and again to get the value returned,
            ' so it reaches the server twice. A DBNull result gives 0, and no row yields Nothing,
            ' which also converts to 0 on return.
            If IsDBNull(cmdSQL.ExecuteScalar()) Then
                Return 0
            Else
                Return cmdSQL.ExecuteScalar()
            End If
        Catch excecaoSql As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdSQL, excecaoSql), excecaoSql)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function

    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim strSQL As String = TipoImportacaoVendaECFDALSQL._consultarSQLInsert()
        Dim cmdSQL As New SqlCommand(strSQL, conexao)
        ' The fourth argument names the source column for each parameter. SqlClient ignores the
        ' sizes 10 and 6 for the fixed-length Int and Bit types, while 40 sets the VarChar length
        ' for the name.
        cmdSQL.Parameters.Add("@Cd_TipoImportacaoVendaECF", SqlDbType.Int, 10, "Cd_TipoImportacaoVendaECF")
        cmdSQL.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmdSQL.Parameters.Add("@Nm_ImportacaoVendaECF", SqlDbType.VarChar, 40, "Nm_ImportacaoVendaECF")
        Return cmdSQL
    End Function
    ''' <summary>
    ''' Declares the same three parameters as the insert builder, so _alterar can fill them by the
    ''' same names.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim strSQL As String = TipoImportacaoVendaECFDALSQL._consultarSQLUpdate()
        Dim cmdSQL As New SqlCommand(strSQL, conexao)
        cmdSQL.Parameters.Add("@Cd_TipoImportacaoVendaECF", SqlDbType.Int, 10, "Cd_TipoImportacaoVendaECF")
        cmdSQL.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmdSQL.Parameters.Add("@Nm_ImportacaoVendaECF", SqlDbType.VarChar, 40, "Nm_ImportacaoVendaECF")
        Return cmdSQL
    End Function
    ''' <summary>
    ''' Only the code parameter is declared, and its value is left for the caller to set.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdTipoImportacaoVendaECF As Integer) As System.Data.Common.DbCommand
        Dim strSQL As String = TipoImportacaoVendaECFDALSQL._consultarSQLDelete()
        Dim cmdSQL As New SqlCommand(strSQL, conexao)
        cmdSQL.Parameters.Add("@Cd_TipoImportacaoVendaECF", SqlDbType.Int, 10, "Cd_TipoImportacaoVendaECF")
        Return cmdSQL
    End Function


End Class
