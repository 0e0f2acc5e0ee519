' Reads and writes one table of saída nota fiscal layout settings on SQL Server, keyed by
' CdPessoaUsuaria, and maintains its PAF checksums. Every method takes its SQL text from
' LayOutNotaFiscalSaidaDALSQL, builds a SqlCommand on BDados.Conexao, binds values, executes it,
' and wraps any SqlException in ExecuteSqlException together with the command text and parameters
' from ParaString.MergeSqlEParametro. The Comandos region declares the parameters for the insert,
' update, delete and checksum-update commands, and the calling methods then fill in the values by
' name. BDados.Conexao must hold an open SqlConnection, because each method casts it with
' DirectCast and executes on it directly.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor
Public Class LayOutNotaFiscalSaidaDALSqlServer
    Implements ILayOutNotaFiscalSaidaDAL

#Region "Consultar"
    ''' <summary>
    ''' Returns an open data reader on the caller's connection, and the caller must close it.
    ''' SqlClient allows only one open reader per connection unless MARS is enabled, so the reader
    ''' has to be read and closed before that connection runs another command.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0) As Common.DbDataReader Implements ILayOutNotaFiscalSaidaDAL._consultar
        Dim sql As String = LayOutNotaFiscalSaidaDALSQL._consultarSQLSelect(CdPessoaUsuaria)
        Dim cmd As New SqlCommand(sql, DirectCast(BDados.Conexao, SqlConnection))
        ' The parameter is added only for a nonzero code, so the SQL built for 0 must not
        ' reference @CdPessoaUsuaria. If it did, SQL Server would reject it and the error would
        ' arrive as ExecuteSqlException. This name has no underscore, unlike the @Cd_PessoaUsuaria
        ' used by the insert, update and delete commands, so the SQL texts must match each
        ' spelling exactly.
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            ' Any SqlException is turned into an ExecuteSqlException carrying the SQL and bound
            ' values, with the original kept as the inner exception. Other exceptions are rethrown
            ' without wrapping.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Obter"
    ''' <summary>
    ''' Follows the same pattern as _consultar but uses the single-record SELECT text. Although
    ''' CdPessoaUsuaria is ByRef, it is only read. A code of 0 again sends the query with no
    ''' parameter.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Common.DbDataReader Implements ILayOutNotaFiscalSaidaDAL._obter
        Dim sql As String = LayOutNotaFiscalSaidaDALSQL._obterSQLSelect(CdPessoaUsuaria)
        Dim cmd As New SqlCommand(sql, DirectCast(BDados.Conexao, SqlConnection))
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Incluir"
    ''' <summary>
    ''' Takes the prepared INSERT command, copies each property of the BO into the parameter of the
    ''' same name, and runs it. The names used here must match those declared in
    ''' _consultarComandoIncluir, because looking up a missing name in the parameter collection
    ''' throws.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef LayOutNotaFiscalSaidaBO As LayOutNotaFiscalSaidaBO) Implements ILayOutNotaFiscalSaidaDAL._incluir
        Dim cmd As Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With LayOutNotaFiscalSaidaBO
            ' Comparing with Nothing treats the type's default value as absent, so a code equal to
            ' that default (0 for a numeric code) is stored as NULL rather than as the value.
            If Not .CdPessoaUsuaria = Nothing Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            ' IsDBNull is true only for DBNull.Value. A property holding Nothing or a default such
            ' as 0 or False skips this test and is assigned as it stands.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoLocalNFCanhoto) Then
                cmd.Parameters("@No_LocalNFCanhoto").Value = .NoLocalNFCanhoto
            Else
                cmd.Parameters("@No_LocalNFCanhoto").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.QtComprimentoPapel) Then
                cmd.Parameters("@Qt_ComprimentoPapel").Value = .QtComprimentoPapel
            Else
                cmd.Parameters("@Qt_ComprimentoPapel").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.QtDistanciaDoTopoLinhaObservacao) Then
                cmd.Parameters("@Qt_DistanciaDoTopoLinhaObservacao").Value = .QtDistanciaDoTopoLinhaObservacao
            Else
                cmd.Parameters("@Qt_DistanciaDoTopoLinhaObservacao").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.QtDistanciaDoTopoPrimeiroItem) Then
                cmd.Parameters("@Qt_DistanciaDoTopoPrimeiroItem").Value = .QtDistanciaDoTopoPrimeiroItem
            Else
                cmd.Parameters("@Qt_DistanciaDoTopoPrimeiroItem").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.QtDistanciaDoTopoUltimoItem) Then
                cmd.Parameters("@Qt_DistanciaDoTopoUltimoItem").Value = .QtDistanciaDoTopoUltimoItem
            Else
                cmd.Parameters("@Qt_DistanciaDoTopoUltimoItem").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.QtLarguraPapel) Then
                cmd.Parameters("@Qt_LarguraPapel").Value = .QtLarguraPapel
            Else
                cmd.Parameters("@Qt_LarguraPapel").Value = System.Convert.DBNull
            End If
        End With

        Try
            ' The affected-row count is discarded, so an insert that matches nothing is not
            ' reported here.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "Alterar"
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef LayOutNotaFiscalSaidaBO As LayOutNotaFiscalSaidaBO) Implements ILayOutNotaFiscalSaidaDAL._alterar
        Dim cmd As Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With LayOutNotaFiscalSaidaBO
            If Not .CdPessoaUsuaria = Nothing Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoLocalNFCanhoto) Then
                cmd.Parameters("@No_LocalNFCanhoto").Value = .NoLocalNFCanhoto
            Else
                cmd.Parameters("@No_LocalNFCanhoto").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.QtComprimentoPapel) Then
                cmd.Parameters("@Qt_ComprimentoPapel").Value = .QtComprimentoPapel
            Else
                cmd.Parameters("@Qt_ComprimentoPapel").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.QtDistanciaDoTopoLinhaObservacao) Then
                cmd.Parameters("@Qt_DistanciaDoTopoLinhaObservacao").Value = .QtDistanciaDoTopoLinhaObservacao
            Else
                cmd.Parameters("@Qt_DistanciaDoTopoLinhaObservacao").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.QtDistanciaDoTopoPrimeiroItem) Then
                cmd.Parameters("@Qt_DistanciaDoTopoPrimeiroItem").Value = .QtDistanciaDoTopoPrimeiroItem
            Else
                cmd.Parameters("@Qt_DistanciaDoTopoPrimeiroItem").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.QtDistanciaDoTopoUltimoItem) Then
                cmd.Parameters("@Qt_DistanciaDoTopoUltimoItem").Value = .QtDistanciaDoTopoUltimoItem
            Else
                cmd.Parameters("@Qt_DistanciaDoTopoUltimoItem").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.QtLarguraPapel) Then
                cmd.Parameters("@Qt_LarguraPapel").Value = .QtLarguraPapel
            Else
                cmd.Parameters("@Qt_LarguraPapel").Value = System.Convert.DBNull
            End If
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "Excluir"
    ''' <summary>
    ''' Deletes by code. Unlike insert and update, there is no zero-to-NULL test here, so a code of
    ''' 0 is sent as the value 0.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) Implements ILayOutNotaFiscalSaidaDAL._excluir
        Dim cmd As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria)
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "Existe"
    ''' <summary>
    ''' Reports whether the existence query returns a non-empty first column. When there are no
    ''' rows, ExecuteScalar returns Nothing, CType yields Nothing, and VB's string comparison treats
    ''' Nothing as equal to String.Empty, so the result is False. A numeric result such as 1 becomes
    ''' "1", so the result is True. A DBNull result cannot be cast to String and raises
    ''' InvalidCastException through the general catch.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Boolean Implements ILayOutNotaFiscalSaidaDAL._existe
        Dim sql As String = LayOutNotaFiscalSaidaDALSQL._existeSQLSelect(CdPessoaUsuaria)
        Dim cmd As New SqlCommand(sql, DirectCast(BDados.Conexao, SqlConnection))
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Dim resultado As String
        Try
            resultado = CType(cmd.ExecuteScalar(), String)
            If resultado <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Consultar Identificador"
    ''' <summary>
    ''' Runs a parameterless scalar query and converts its result to Integer. When there are no
    ''' rows, the Nothing result converts to 0. Callers therefore cannot tell an empty table from a
    ''' real 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ILayOutNotaFiscalSaidaDAL._consultarIdentificador
        Dim sql As String = LayOutNotaFiscalSaidaDALSQL._consultarSQLSelectIdentificador
        Dim cmd As New SqlCommand(sql, DirectCast(BDados.Conexao, SqlConnection))
        Try
            Return CType(cmd.ExecuteScalar(), Integer)
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Obter CheckSum"
    ''' <summary>
    ''' Returns the stored checksum for one code, or 0 when the value is missing.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Integer Implements ILayOutNotaFiscalSaidaDAL._obterNoCheckSum
        Dim sql As String = LayOutNotaFiscalSaidaDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria)
        Dim cmd As New SqlCommand(sql, DirectCast(BDados.Conexao, SqlConnection))
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            ' ExecuteScalar runs twice, once for the DBNull test and once for the conversion, so
            ' the query reaches the server twice. If there is no row, the first call returns
            ' Nothing rather than DBNull, and the second converts Nothing to 0. Both missing cases
            ' therefore return 0.
            If IsDBNull(cmd.ExecuteScalar) Then
                Return 0
            Else
                Return CType(cmd.ExecuteScalar, Integer)
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Atualizar CheckSum de registro"
    ''' <summary>
    ''' Recomputes the checksum of one record, binding only the key. As in _incluir, a
    ''' default-valued code is sent as NULL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef LayOutNotaFiscalSaidaBO As LayOutNotaFiscalSaidaBO) Implements ILayOutNotaFiscalSaidaDAL._atualizarCheckSumDeRegistroPAF
        Dim cmd As Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With LayOutNotaFiscalSaidaBO
            If Not .CdPessoaUsuaria = Nothing Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "Atualizar CheckSum de tbela PAF"
    ''' <summary>
    ''' Runs the table-wide checksum update with no parameters. The affected-row count is discarded.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ILayOutNotaFiscalSaidaDAL._atualizarCheckSumDeTabelaPAF
        Dim cmd As Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "Validar CheckSum de tbela PAF"
    ''' <summary>
    ''' resultado starts as False and becomes True only when the scalar equals 0.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ILayOutNotaFiscalSaidaDAL._validarCheckSumDeTabelaPAF
        Dim sql As String = LayOutNotaFiscalSaidaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim cmd As New SqlCommand(sql, DirectCast(BDados.Conexao, SqlConnection))
        Dim resultado As Boolean = Nothing
        Try
            ' The comparison is late-bound on the Object returned, and VB treats Nothing as the
            ' zero of the other operand. For example, a result of 0 gives True, 3 gives False, and
            ' no rows gives True.
            If cmd.ExecuteScalar = 0 Then
                resultado = True
            End If
            Return resultado
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Validar CheckSum de registro PAF"
    ''' <summary>
    ''' Performs the per-record form of the table check. The key parameter is declared here rather
    ''' than in a Comandos factory, and its value follows the same Nothing-to-NULL rule as the other
    ''' writers.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef LayOutNotaFiscalSaidaBO As LayOutNotaFiscalSaidaBO) As Boolean Implements ILayOutNotaFiscalSaidaDAL._validarCheckSumDeRegistroPAF
        Dim sql As String = LayOutNotaFiscalSaidaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim cmd As New SqlCommand(sql, DirectCast(BDados.Conexao, SqlConnection))
        Dim resultado As Boolean
        ' SqlDbType.Int has a fixed size, so SqlClient ignores the size of 10. The source column
        ' name is used only when the command serves a data adapter.
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        With LayOutNotaFiscalSaidaBO
            If Not .CdPessoaUsuaria = Nothing Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
        End With
        Try
            ' Like the table check, this returns True for 0 or for no rows, and False for any
            ' other value.
            If cmd.ExecuteScalar = 0 Then
                resultado = True
            End If
            Return resultado
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Comandos"
    ''' <summary>
    ''' Builds the INSERT command with eight declared parameters and no values; _incluir sets the
    ''' values afterwards. Adding a column means changing this list, the INSERT text and _incluir
    ''' together.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As System.Data.Common.DbCommand
        Dim sql As String = LayOutNotaFiscalSaidaDALSQL._consultarSQLInsert()
        Dim cmd As New SqlCommand(sql, DirectCast(conexao, SqlConnection))
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ' Bit is a fixed-size type, so the size of 6 has no effect. The value passed in from
        ' IcSincronizado is converted to a bit by SqlClient when the command runs.
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@No_LocalNFCanhoto", SqlDbType.Int, 10, "No_LocalNFCanhoto")
        cmd.Parameters.Add("@Qt_ComprimentoPapel", SqlDbType.Int, 10, "Qt_ComprimentoPapel")
        cmd.Parameters.Add("@Qt_DistanciaDoTopoLinhaObservacao", SqlDbType.Int, 10, "Qt_DistanciaDoTopoLinhaObservacao")
        cmd.Parameters.Add("@Qt_DistanciaDoTopoPrimeiroItem", SqlDbType.Int, 10, "Qt_DistanciaDoTopoPrimeiroItem")
        cmd.Parameters.Add("@Qt_DistanciaDoTopoUltimoItem", SqlDbType.Int, 10, "Qt_DistanciaDoTopoUltimoItem")
        cmd.Parameters.Add("@Qt_LarguraPapel", SqlDbType.Int, 10, "Qt_LarguraPapel")
        Return cmd
    End Function

    ''' <summary>
    ''' Declares the same parameter list as _consultarComandoIncluir and must stay in step with
    ''' _alterar and the UPDATE text.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As System.Data.Common.DbCommand
        Dim sql As String = LayOutNotaFiscalSaidaDALSQL._consultarSQLUpdate()
        Dim cmd As New SqlCommand(sql, DirectCast(conexao, SqlConnection))
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@No_LocalNFCanhoto", SqlDbType.Int, 10, "No_LocalNFCanhoto")
        cmd.Parameters.Add("@Qt_ComprimentoPapel", SqlDbType.Int, 10, "Qt_ComprimentoPapel")
        cmd.Parameters.Add("@Qt_DistanciaDoTopoLinhaObservacao", SqlDbType.Int, 10, "Qt_DistanciaDoTopoLinhaObservacao")
        cmd.Parameters.Add("@Qt_DistanciaDoTopoPrimeiroItem", SqlDbType.Int, 10, "Qt_DistanciaDoTopoPrimeiroItem")
        cmd.Parameters.Add("@Qt_DistanciaDoTopoUltimoItem", SqlDbType.Int, 10, "Qt_DistanciaDoTopoUltimoItem")
        cmd.Parameters.Add("@Qt_LarguraPapel", SqlDbType.Int, 10, "Qt_LarguraPapel")
        Return cmd
    End Function

    ''' <summary>
    ''' The CdPessoaUsuaria argument is not used here. This function only declares the parameter,
    ''' and _excluir assigns its value afterwards.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbCommand
        Dim sql As String = LayOutNotaFiscalSaidaDALSQL._consultarSQLDelete()
        Dim cmd As New SqlCommand(sql, DirectCast(conexao, SqlConnection))
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Return cmd
    End Function

    ''' <summary>
    ''' Declares only the key parameter for the per-record checksum update.
    ''' _atualizarCheckSumDeRegistroPAF then fills its value from the BO.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As System.Data.Common.DbCommand
        Dim sql As String = LayOutNotaFiscalSaidaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim cmd As New SqlCommand(sql, DirectCast(conexao, SqlConnection))
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Return cmd
    End Function

    ''' <summary>
    ''' Returns the table-wide checksum update command without parameters, so its SQL text must not
    ''' reference any parameter.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As System.Data.Common.DbCommand
        Dim sql As String = LayOutNotaFiscalSaidaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim cmd As New SqlCommand(sql, DirectCast(conexao, SqlConnection))
        Return cmd
    End Function
#End Region

End Class
