' Runs SQL Server commands for rows keyed by an NCM chapter code and an NCM position code, on the
' connection held by the BancoDeDados passed to each call. Each interface method takes its SQL
' text from NCMPosicaoDALSQL, builds a fresh SqlCommand, binds the integer keys and runs it, so no
' state is kept between calls. The value -1 in a key means "not supplied": read commands then
' leave that parameter out, and write commands send DBNull instead. Every SqlException is rethrown
' as ExecuteSqlException, carrying a message built from the failing command and the error. Readers
' are handed back open, so the caller must close them.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

Public Class NCMPosicaoDALSqlServer
    Implements INCMPosicaoDAL


    Private Function INCMPosicaoDAL__consultar(ByRef BDados As BancoDeDados, Optional ByVal CdNCMCapitulo As Integer = -1, Optional ByVal CdNCMPosicao As Integer = -1) As System.Data.Common.DbDataReader Implements INCMPosicaoDAL._consultar

        Dim vSql As String
        vSql = NCMPosicaoDALSQL._consultarSQLSelect(CdNCMCapitulo, CdNCMPosicao)
        Dim vCommand As SqlCommand = New SqlCommand(vSql, BDados.Conexao)

        If Not CdNCMCapitulo = -1 Then
            With vCommand
                ' Read queries use the names @CdNCMCapitulo and @CdNCMPosicao, without the
                ' underscore that the insert, update and delete helpers use.
                .Parameters.Add("@CdNCMCapitulo", SqlDbType.Int)
                .Parameters("@CdNCMCapitulo").Value = CdNCMCapitulo
            End With
        End If
        If Not CdNCMPosicao = -1 Then
            With vCommand
                .Parameters.Add("@CdNCMPosicao", SqlDbType.Int)
                .Parameters("@CdNCMPosicao").Value = CdNCMPosicao
            End With
        End If
        Try
            Dim vRetorno As SqlClient.SqlDataReader
            ' ExecuteReader needs BDados.Conexao to be open already, because nothing here opens
            ' it. The reader keeps using that connection until the caller closes it.
            vRetorno = vCommand.ExecuteReader()
            Return vRetorno
        Catch ex As SqlException
            ' Keeps the original SqlException as the inner exception, so its error number and
            ' details are still available to callers.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(vCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Binds the keys the same way as _consultar, but both keys must be passed. A -1 still drops
    ''' its parameter, so the text from _obterSQLSelect has to match what is bound.
    ''' </summary>
    Private Function INCMPosicaoDAL__obter(ByRef BDados As BancoDeDados, ByRef CdNCMCapitulo As Integer, ByRef CdNCMPosicao As Integer) As System.Data.Common.DbDataReader Implements INCMPosicaoDAL._obter
        Dim vSql As String = NCMPosicaoDALSQL._obterSQLSelect(CdNCMCapitulo, CdNCMPosicao)
        Dim vCommand As SqlCommand = New SqlCommand(vSql, BDados.Conexao)

        If Not CdNCMCapitulo = -1 Then
            With vCommand
                .Parameters.Add("@CdNCMCapitulo", SqlDbType.Int)
                .Parameters("@CdNCMCapitulo").Value = CdNCMCapitulo
            End With
        End If
        If Not CdNCMPosicao = -1 Then
            With vCommand
                .Parameters.Add("@CdNCMPosicao", SqlDbType.Int)
                .Parameters("@CdNCMPosicao").Value = CdNCMPosicao
            End With
        End If
        Try
            Dim vRetorno As SqlClient.SqlDataReader
            vRetorno = vCommand.ExecuteReader()
            Return vRetorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(vCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Takes a command whose three parameters already exist, then only assigns values. A key of -1
    ''' is stored as DBNull, so the row gets a NULL in that column rather than -1.
    ''' </summary>
    Private Sub INCMPosicaoDAL__incluir(ByRef BDados As BancoDeDados, ByRef NCMPosicaoBO As NCMPosicaoBO) Implements INCMPosicaoDAL._incluir
        Dim vCommand As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With NCMPosicaoBO
            If Not .CdNCMCapitulo = -1 Then
                ' The indexer looks up the parameter by exact name, so it throws if
                ' _consultarComandoIncluir does not declare "@Cd_NCMCapitulo" with the same
                ' spelling.
                vCommand.Parameters("@Cd_NCMCapitulo").Value = .CdNCMCapitulo
            Else
                vCommand.Parameters("@Cd_NCMCapitulo").Value = System.Convert.DBNull
            End If
            If Not .CdNCMPosicao = -1 Then
                vCommand.Parameters("@Cd_NCMPosicao").Value = .CdNCMPosicao
            Else
                vCommand.Parameters("@Cd_NCMPosicao").Value = System.Convert.DBNull
            End If
            ' This branch is taken only when the property holds DBNull.Value. Any other value,
            ' including False, is sent as it stands.
            If Not IsDBNull(.IcSincronizado) Then
                vCommand.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                vCommand.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If
        End With
        Try
            vCommand.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(vCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Fills the parameters exactly as _incluir does, using the UPDATE text. Which row changes
    ''' depends on how that text uses the two key parameters.
    ''' </summary>
    Private Sub INCMPosicaoDAL__alterar(ByRef BDados As BancoDeDados, ByRef NCMPosicaoBO As NCMPosicaoBO) Implements INCMPosicaoDAL._alterar
        Dim vCommand As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With NCMPosicaoBO
            If Not .CdNCMCapitulo = -1 Then
                vCommand.Parameters("@Cd_NCMCapitulo").Value = .CdNCMCapitulo
            Else
                vCommand.Parameters("@Cd_NCMCapitulo").Value = System.Convert.DBNull
            End If
            If Not .CdNCMPosicao = -1 Then
                vCommand.Parameters("@Cd_NCMPosicao").Value = .CdNCMPosicao
            Else
                vCommand.Parameters("@Cd_NCMPosicao").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                vCommand.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                vCommand.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If
        End With
        Try
            vCommand.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(vCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the other writers, this one sends the keys unchanged, with no -1 check, so a -1 is
    ''' compared as a real value.
    ''' </summary>
    Private Sub INCMPosicaoDAL__excluir(ByRef BDados As BancoDeDados, ByRef CdNCMCapitulo As Integer, ByRef CdNCMPosicao As Integer) Implements INCMPosicaoDAL._excluir
        Dim vCommand As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdNCMCapitulo, CdNCMPosicao)
        vCommand.Parameters("@Cd_NCMCapitulo").Value = CdNCMCapitulo
        vCommand.Parameters("@Cd_NCMPosicao").Value = CdNCMPosicao
        Try
            vCommand.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(vCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub


    ''' <summary>
    ''' Passing -1 leaves that key unbound, as in the read methods.
    ''' </summary>
    Private Function INCMPosicaoDAL__existe(ByRef BDados As BancoDeDados, ByRef CdNCMCapitulo As Integer, ByRef CdNCMPosicao As Integer) As Boolean Implements INCMPosicaoDAL._existe
        Dim vSql As String = NCMPosicaoDALSQL._existeSQLSelect(CdNCMCapitulo, CdNCMPosicao)
        Dim vCommand As SqlCommand = New SqlCommand(vSql, BDados.Conexao)

        If Not CdNCMCapitulo = -1 Then
            With vCommand
                .Parameters.Add("@CdNCMCapitulo", SqlDbType.Int)
                .Parameters("@CdNCMCapitulo").Value = CdNCMCapitulo
            End With
        End If
        If Not CdNCMPosicao = -1 Then
            With vCommand
                .Parameters.Add("@CdNCMPosicao", SqlDbType.Int)
                .Parameters("@CdNCMPosicao").Value = CdNCMPosicao
            End With
        End If

        Try
            Dim vRetorno As String
            ' ExecuteScalar returns the first column of the first row. When there is no row it
            ' returns Nothing, and in Visual Basic Nothing = String.Empty is True, so an empty
            ' result yields False. A result of "1" yields True.
            vRetorno = vCommand.ExecuteScalar()
            If Not vRetorno = String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(vCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Takes no parameters, and the scalar result is converted implicitly to Integer on return.
    ''' </summary>
    Private Function INCMPosicaoDAL__consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements INCMPosicaoDAL._consultarIdentificador
        Dim vSql As String
        vSql = NCMPosicaoDALSQL._consultarSQLSelectIdentificador()
        Dim vCommand As SqlCommand = New SqlCommand(vSql, BDados.Conexao)
        Try
            Return vCommand.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(vCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Returns the stored checksum for one key pair, with 0 when the column is NULL.
    ''' </summary>
    Private Function INCMPosicaoDAL__obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdNCMCapitulo As Integer, ByRef CdNCMPosicao As Integer) As Integer Implements INCMPosicaoDAL._obterNoCheckSum
        Dim vSql As String = NCMPosicaoDALSQL._obterNoCheckSumSQLSelect(CdNCMCapitulo, CdNCMPosicao)
        Dim vCommand As SqlCommand = New SqlCommand(vSql, BDados.Conexao)

        If Not CdNCMCapitulo = -1 Then
            With vCommand
                .Parameters.Add("@CdNCMCapitulo", SqlDbType.Int)
                .Parameters("@CdNCMCapitulo").Value = CdNCMCapitulo
            End With
        End If
        If Not CdNCMPosicao = -1 Then
            With vCommand
                .Parameters.Add("@CdNCMPosicao", SqlDbType.Int)
                .Parameters("@CdNCMPosicao").Value = CdNCMPosicao
            End With
        End If
        Try
            ' The query runs here once to test for DBNull, and again below to return the value.
            ' When there is no row, Nothing is not DBNull, and Nothing converted to Integer is
            ' also 0.
            If IsDBNull(vCommand.ExecuteScalar) Then
                Return 0
            Else
                Return vCommand.ExecuteScalar
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(vCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Re-runs the per-row checksum update for the keys in the object. As in _incluir, a -1 key is
    ''' sent as DBNull, and IcSincronizado is not sent.
    ''' </summary>
    Private Sub INCMPosicaoDAL__atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NCMPosicaoBO As NCMPosicaoBO) Implements INCMPosicaoDAL._atualizarCheckSumDeRegistroPAF
        Dim vCommand As System.Data.Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With NCMPosicaoBO
            If Not .CdNCMCapitulo = -1 Then
                vCommand.Parameters("@Cd_NCMCapitulo").Value = .CdNCMCapitulo
            Else
                vCommand.Parameters("@Cd_NCMCapitulo").Value = System.Convert.DBNull
            End If
            If Not .CdNCMPosicao = -1 Then
                vCommand.Parameters("@Cd_NCMPosicao").Value = .CdNCMPosicao
            Else
                vCommand.Parameters("@Cd_NCMPosicao").Value = System.Convert.DBNull
            End If
        End With

        Try
            vCommand.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(vCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Has no parameters, so whatever the update text does applies to the whole table.
    ''' </summary>
    Private Sub INCMPosicaoDAL__atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements INCMPosicaoDAL._atualizarCheckSumDeTabelaPAF
        Dim vCommand As System.Data.Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            vCommand.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(vCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the scalar equals 0. For example, a result of 3 gives False.
    ''' </summary>
    Private Function INCMPosicaoDAL__validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements INCMPosicaoDAL._validarCheckSumDeTabelaPAF
        Dim vSql As String = NCMPosicaoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim vCommand As SqlCommand = New SqlCommand(vSql, BDados.Conexao)

        Dim ret As Boolean = False
        Try
            If (vCommand.ExecuteScalar = 0) Then
                ret = True
            End If
            Return ret

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(vCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Binds keys only when they are not -1, using the underscore names that appear in the write
    ''' commands. Left unassigned, ret keeps the Boolean default False whenever the scalar is not 0.
    ''' </summary>
    Private Function INCMPosicaoDAL__validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NCMPosicaoBO As NCMPosicaoBO) As Boolean Implements INCMPosicaoDAL._validarCheckSumDeRegistroPAF
        Dim vSql As String = NCMPosicaoDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim vCommand As SqlCommand = New SqlCommand(vSql, BDados.Conexao)

        With NCMPosicaoBO
            If Not .CdNCMCapitulo = -1 Then
                vCommand.Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")
                vCommand.Parameters("@Cd_NCMCapitulo").Value = .CdNCMCapitulo
            End If
            If Not .CdNCMPosicao = -1 Then
                vCommand.Parameters.Add("@Cd_NCMPosicao", SqlDbType.Int, 10, "Cd_NCMPosicao")
                vCommand.Parameters("@Cd_NCMPosicao").Value = .CdNCMPosicao
            End If
        End With

        Dim ret As Boolean
        Try
            If (vCommand.ExecuteScalar = 0) Then
                ret = True
            End If
            Return ret
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(vCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Declares each parameter with its type, size and source column, and leaves the values to the
    ''' caller. The names declared here are the ones the caller's indexer lookups rely on.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim vSql As String = NCMPosicaoDALSQL._consultarSQLInsert()

        Dim vCommand As SqlCommand = New SqlCommand(vSql, conexao)

        vCommand.Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")
        vCommand.Parameters.Add("@Cd_NCMPosicao", SqlDbType.Int, 10, "Cd_NCMPosicao")
        vCommand.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return vCommand

    End Function

    ''' <summary>
    ''' Declares the same three parameters as the insert command, so _alterar can fill them in the
    ''' same way _incluir does.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim vSql As String
        vSql = NCMPosicaoDALSQL._consultarSQLUpdate()

        Dim vCommand As SqlCommand = New SqlCommand(vSql, conexao)
        vCommand.Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")
        vCommand.Parameters.Add("@Cd_NCMPosicao", SqlDbType.Int, 10, "Cd_NCMPosicao")
        vCommand.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return vCommand

    End Function

    ''' <summary>
    ''' Takes the key arguments but declares only the parameters. _excluir assigns their values
    ''' after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdNCMCapitulo As Integer, ByRef CdNCMPosicao As Integer) As System.Data.Common.DbCommand
        Dim vSql As String
        vSql = NCMPosicaoDALSQL._consultarSQLDelete()
        Dim vCommand As SqlCommand = New SqlCommand(vSql, conexao)

        vCommand.Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")
        vCommand.Parameters.Add("@Cd_NCMPosicao", SqlDbType.Int, 10, "Cd_NCMPosicao")

        Return vCommand

    End Function

    ''' <summary>
    ''' Declares only the two key parameters, matching what _atualizarCheckSumDeRegistroPAF assigns.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim vSql As String

        vSql = NCMPosicaoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim vCommand As SqlCommand = New SqlCommand(vSql, conexao)

        vCommand.Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")
        vCommand.Parameters.Add("@Cd_NCMPosicao", SqlDbType.Int, 10, "Cd_NCMPosicao")

        Return vCommand

    End Function

    ''' <summary>
    ''' Builds a command with no parameters, because the table-wide checksum update takes no keys.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim vSql As String

        vSql = NCMPosicaoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Return New SqlCommand(vSql, conexao)

    End Function

End Class
