' Provides SQL Server data access for NCM chapter records behind INCMCapituloDAL. Each method
' takes its SQL text from NCMCapituloDALSQL, builds a SqlCommand on the connection held by
' BancoDeDados, binds the chapter code, and runs it as a reader, a scalar or a non-query. Any
' SqlException is rethrown as ExecuteSqlException, whose message merges the command text and
' parameters through Conversor.ParaString.MergeSqlEParametro. A code of -1 means "no code":
' queries then omit the parameter, and writes send NULL. The checksum methods update or check
' per-record and per-table checksums with their own statements.
Imports BriviLio.Valor.Comum

''' <summary>
''' All members are Private, so callers reach the public operations only through an INCMCapituloDAL
''' reference.
''' </summary>
Public Class NCMCapituloDALSqlServer
    Implements INCMCapituloDAL

#Region "Métodos Públicos"
    ''' <summary>
    ''' Consultar
    ''' </summary>
    ''' <param name="BDados">Instância da classe de Banco de Dados</param>
    ''' <param name="CdNCMCapitulo">Parâmetro para filtragem - Identificador</param>
    ''' <returns>IDataReader com registros</returns>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdNCMCapitulo As Integer = -1) As Common.DbDataReader Implements INCMCapituloDAL._consultar
        ' The builder gets the same code, so the SQL text it returns must match the parameter
        ' binding below: with -1 no @CdNCMCapitulo parameter is added.
        Dim comandoSql As String = NCMCapituloDALSQL._consultarSQLSelect(CdNCMCapitulo)
        Dim comando As New SqlClient.SqlCommand(comandoSql, BDados.Conexao)

        With comando
            If (CdNCMCapitulo <> -1) Then
                .Parameters.Add("@CdNCMCapitulo", SqlDbType.Int)
                .Parameters("@CdNCMCapitulo").Value = CdNCMCapitulo
            End If
        End With

        Try
            Dim dr As SqlClient.SqlDataReader
            ' The reader is returned still open and keeps the connection busy, so the caller must
            ' close it before running another command on BDados.Conexao.
            dr = comando.ExecuteReader
            Return dr
        Catch ex As SqlClient.SqlException
            ' The original SqlException stays as the inner exception, and the message carries the
            ' SQL and its parameter values for diagnosis.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Works the same way as _consultar, but the code is required and passed ByRef; a -1 still
    ''' skips the parameter.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdNCMCapitulo As Integer) As Common.DbDataReader Implements INCMCapituloDAL._obter
        Dim comandoSql As String = NCMCapituloDALSQL._obterSQLSelect(CdNCMCapitulo)
        Dim comando As New SqlClient.SqlCommand(comandoSql, BDados.Conexao)

        With comando
            If (CdNCMCapitulo <> -1) Then
                .Parameters.Add("@CdNCMCapitulo", SqlDbType.Int)
                .Parameters("@CdNCMCapitulo").Value = CdNCMCapitulo
            End If
        End With

        Try
            Dim dr As SqlClient.SqlDataReader
            dr = comando.ExecuteReader
            Return dr
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Inserts one record. The command comes with both parameters already declared, so only their
    ''' values are set here.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef NCMCapituloBO As NCMCapituloBO) Implements INCMCapituloDAL._incluir
        Dim comando As Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With NCMCapituloBO
            ' A real code such as 5 binds 5, while -1 binds NULL. This maps the in-memory sentinel
            ' to a database null.
            If (.CdNCMCapitulo <> -1) Then comando.Parameters("@Cd_NCMCapitulo").Value = .CdNCMCapitulo Else comando.Parameters("@Cd_NCMCapitulo").Value = Convert.DBNull
            ' IcSincronizado becomes NULL only when it holds DBNull.Value; any other value is sent
            ' as a bit.
            If (Not IsDBNull(.IcSincronizado)) Then comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
        End With

        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef NCMCapituloBO As NCMCapituloBO) Implements INCMCapituloDAL._alterar
        Dim comando As Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With NCMCapituloBO
            If (.CdNCMCapitulo <> -1) Then comando.Parameters("@Cd_NCMCapitulo").Value = .CdNCMCapitulo Else comando.Parameters("@Cd_NCMCapitulo").Value = Convert.DBNull
            If (Not IsDBNull(.IcSincronizado)) Then comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
        End With

        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdNCMCapitulo As Integer) Implements INCMCapituloDAL._excluir
        ' The helper declares @Cd_NCMCapitulo without a value, so it must be set on the next line
        ' before execution.
        Dim comando As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdNCMCapitulo)
        comando.Parameters("@Cd_NCMCapitulo").Value = CdNCMCapitulo
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdNCMCapitulo As Integer) As Boolean Implements INCMCapituloDAL._existe
        Dim comandoSql As String = NCMCapituloDALSQL._existeSQLSelect(CdNCMCapitulo)
        Dim comando As New SqlClient.SqlCommand(comandoSql, BDados.Conexao)

        With comando
            If (CdNCMCapitulo <> -1) Then
                .Parameters.Add("@CdNCMCapitulo", SqlDbType.Int)
                .Parameters("@CdNCMCapitulo").Value = CdNCMCapitulo
            End If
        End With

        ' ExecuteScalar returns the first column of the first row, or Nothing when no row matches,
        ' and the value is converted to String here.
        Dim existe As String
        Try
            existe = comando.ExecuteScalar()
            ' VB string comparison treats Nothing as equal to String.Empty, so no matching row
            ' gives False. Any non-empty first value gives True.
            If (existe <> String.Empty) Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements INCMCapituloDAL._consultarIdentificador
        Dim comandoSql As String = NCMCapituloDALSQL._consultarSQLSelectIdentificador()
        Dim comando As New SqlClient.SqlCommand(comandoSql, BDados.Conexao)

        Try
            ' The scalar Object is converted implicitly to Integer on return.
            Return comando.ExecuteScalar()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdNCMCapitulo As Integer) As Integer Implements INCMCapituloDAL._obterNoCheckSum
        Dim comandoSql As String = NCMCapituloDALSQL._obterNoCheckSumSQLSelect(CdNCMCapitulo)
        Dim comando As New SqlClient.SqlCommand(comandoSql, BDados.Conexao)

        With comando
            If (CdNCMCapitulo <> -1) Then
                .Parameters.Add("@CdNCMCapitulo", SqlDbType.Int)
                .Parameters("@CdNCMCapitulo").Value = CdNCMCapitulo
            End If
        End With
        Try
            ' A NULL scalar gives 0. Otherwise the query runs a second time, and that result is
            ' converted to Integer and returned.
            If IsDBNull(comando.ExecuteScalar()) Then Return 0
            Return comando.ExecuteScalar()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Recomputes the checksum of one record. The code is bound the same way as in _incluir, with
    ''' -1 sent as NULL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NCMCapituloBO As NCMCapituloBO) Implements INCMCapituloDAL._atualizarCheckSumDeRegistroPAF
        Dim comando As Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With NCMCapituloBO
            If (.CdNCMCapitulo <> -1) Then comando.Parameters("@Cd_NCMCapitulo").Value = .CdNCMCapitulo Else comando.Parameters("@Cd_NCMCapitulo").Value = Convert.DBNull
        End With

        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Table-level checksum update. It takes no parameters, so it acts on whatever the SQL text
    ''' targets.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements INCMCapituloDAL._atualizarCheckSumDeTabelaPAF
        Dim comando As Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements INCMCapituloDAL._validarCheckSumDeTabelaPAF
        Dim comandoSql As String = NCMCapituloDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim comando As New SqlClient.SqlCommand(comandoSql, BDados.Conexao)
        Dim retorno As Boolean = False
        Try
            ' True only when the scalar equals 0; any other number leaves retorno False.
            If (comando.ExecuteScalar = 0) Then
                retorno = True
            End If
            Return retorno
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Checks the checksum of one record and returns True only when the scalar is 0.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NCMCapituloBO As NCMCapituloBO) As Boolean Implements INCMCapituloDAL._validarCheckSumDeRegistroPAF
        Dim comandoSql As String = NCMCapituloDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim comando As New SqlClient.SqlCommand(comandoSql, BDados.Conexao)
        With NCMCapituloBO
            ' Here the skip value is 0, not -1, and the parameter is named @Cd_NCMCapitulo with an
            ' underscore. For code 0 the command runs without it.
            If (.CdNCMCapitulo <> 0) Then comando.Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int).Value = .CdNCMCapitulo
        End With
        ' Starts as False by default, so a nonzero scalar returns False.
        Dim retorno As Boolean
        Try
            If (comando.ExecuteScalar = 0) Then
                retorno = True
            End If
            Return retorno
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region
#Region "Métodos Private"
    ''' <summary>
    ''' Declares the insert parameters with their sizes and source column names but no values.
    ''' _incluir fills them in.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim comandoSql As String = NCMCapituloDALSQL._consultarSQLInsert()
        Dim comando As New SqlClient.SqlCommand(comandoSql, conexao)
        comando.Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Return comando
    End Function
    ''' <summary>
    ''' Declares the same two parameters as the insert command, which lets _alterar bind values
    ''' exactly as _incluir does.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim comandoSql As String = NCMCapituloDALSQL._consultarSQLUpdate()
        Dim comando As New SqlClient.SqlCommand(comandoSql, conexao)
        comando.Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Return comando
    End Function
    ''' <summary>
    ''' The CdNCMCapitulo argument is not used in building the command. _excluir sets the parameter
    ''' value after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdNCMCapitulo As Integer) As Common.DbCommand
        Dim comandoSql As String = NCMCapituloDALSQL._consultarSQLDelete()
        Dim comando As New SqlClient.SqlCommand(comandoSql, conexao)
        comando.Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")
        Return comando
    End Function
    ''' <summary>
    ''' Builds the per-record checksum command with only the chapter code parameter, which
    ''' _atualizarCheckSumDeRegistroPAF fills in.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim comandoSql As String = NCMCapituloDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim comando As New SqlClient.SqlCommand(comandoSql, conexao)
        comando.Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")
        Return comando
    End Function
    ''' <summary>
    ''' The table-level checksum statement needs no parameters, so the command is returned as built.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim comandoSql As String = NCMCapituloDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim comando As New SqlClient.SqlCommand(comandoSql, conexao)
        Return comando
    End Function
#End Region

End Class
