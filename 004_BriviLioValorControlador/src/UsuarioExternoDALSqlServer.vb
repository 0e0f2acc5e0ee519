''' <summary>
''' Reads and writes external user rows on SQL Server through the open connection held by a
''' BancoDeDados, implementing IUsuarioExternoDAL. The query methods take their SQL text from
''' UsuarioExternoDALSQL, bind typed parameters only for the inputs they were given, and run the
''' command on BDados.Conexao. Insert, update and delete instead use prebuilt commands from the
''' helper region, whose parameters are filled from a UsuarioExternoBO or an id. Readers are
''' returned still open for the caller to consume and close, and every SqlException is rethrown as
''' ExecuteSqlException.
''' </summary>
Public Class UsuarioExternoDALSqlServer
    Implements IUsuarioExternoDAL

#Region "_Membros de IUsuarioExternoDAL"
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal DsCPF As String = "", Optional ByVal DsTelefone As String = "", Optional ByVal IdUsuarioExterno As Integer = 0) As System.Data.Common.DbDataReader Implements IUsuarioExternoDAL._consultar
        Dim strSQL As String

        strSQL = UsuarioExternoDALSQL._consultarSQLSelect(DsCPF, DsTelefone, IdUsuarioExterno)

        Dim objCommand As New SqlClient.SqlCommand(strSQL, BDados.Conexao)
        With objCommand
            If DsCPF.Trim <> "" Then
                .Parameters.Add("@DsCPF", SqlDbType.VarChar)
                .Parameters("@DsCPF").Value = DsCPF
            End If
            If DsTelefone.Trim <> "" Then
                .Parameters.Add("@DsTelefone", SqlDbType.VarChar)
                .Parameters("@DsTelefone").Value = DsTelefone
            End If
            If IdUsuarioExterno <> 0 Then
                .Parameters.Add("@IdUsuarioExterno", SqlDbType.Int)
                .Parameters("@IdUsuarioExterno").Value = IdUsuarioExterno
            End If
        End With

        Try
            ' The reader is handed back open on the shared connection, so the caller owns it and
            ' must close it before other commands run there, unless the connection allows multiple
            ' active result sets.
            Return objCommand.ExecuteReader()
        Catch objException As SqlClient.SqlException
            ' The new exception gets a message built by MergeSqlEParametro from the failing
            ' command and the SqlException, and the SqlException is kept as the inner exception.
            Throw New BriviLio.Valor.Controlador.ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(objCommand, objException), objException)
        Catch objException As Exception
            ' Errors other than SqlException are rethrown without wrapping and keep their type.
            Throw objException
        End Try
    End Function

    Private Function _obter(ByRef BDados As BancoDeDados, ByRef IdUsuarioExterno As Integer) As System.Data.Common.DbDataReader Implements IUsuarioExternoDAL._obter
        Dim strSQL As String

        strSQL = UsuarioExternoDALSQL._obterSQLSelect(IdUsuarioExterno)

        Dim objCommand As New SqlClient.SqlCommand(strSQL, BDados.Conexao)
        With objCommand
            If IdUsuarioExterno <> 0 Then
                .Parameters.Add("@IdUsuarioExterno", SqlDbType.Int)
                .Parameters("@IdUsuarioExterno").Value = IdUsuarioExterno
            End If
        End With

        Try
            Return objCommand.ExecuteReader()
        Catch objException As SqlClient.SqlException
            Throw New BriviLio.Valor.Controlador.ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(objCommand, objException), objException)
        Catch objException As Exception
            Throw objException
        End Try
    End Function

    ''' <summary>
    ''' Missing values are mapped rather than skipped: a Nothing CPF or phone is sent as an empty
    ''' string, and an id of 0 is sent as database NULL, so all three declared parameters always
    ''' carry a value. For example, IdUsuarioExterno = 0 with DsCPF = Nothing sends NULL and ''.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef UsuarioExternoBO As UsuarioExternoBO) Implements IUsuarioExternoDAL._incluir
        Dim cmd As Common.DbCommand
        cmd = _consultarComandoIncluir(BDados.Conexao)

        With UsuarioExternoBO
            If Not UsuarioExternoBO.DsCPF Is Nothing Then
                cmd.Parameters("@DsCPF").Value = .DsCPF
            Else
                cmd.Parameters("@DsCPF").Value = String.Empty
            End If
            If Not UsuarioExternoBO.IdUsuarioExterno = 0 Then
                cmd.Parameters("@IdUsuarioExterno").Value = UsuarioExternoBO.IdUsuarioExterno
            Else
                cmd.Parameters("@IdUsuarioExterno").Value = Convert.DBNull
            End If
            If Not UsuarioExternoBO.DsTelefone Is Nothing Then
                cmd.Parameters("@DsTelefone").Value = .DsTelefone
            Else
                cmd.Parameters("@DsTelefone").Value = String.Empty
            End If
        End With
        Try
            cmd.ExecuteNonQuery()
        Catch objException As SqlClient.SqlException
            Throw New BriviLio.Valor.Controlador.ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, objException), objException)
        Catch objException As Exception
            Throw objException
        End Try
    End Sub

    ''' <summary>
    ''' Applies the same value mapping as _incluir to the update command: Nothing strings become ''
    ''' and an id of 0 becomes NULL.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef UsuarioExternoBO As UsuarioExternoBO) Implements IUsuarioExternoDAL._alterar
        Dim cmd As Common.DbCommand
        cmd = _consultarComandoAtualizar(BDados.Conexao)

        With UsuarioExternoBO
            If Not UsuarioExternoBO.DsCPF Is Nothing Then
                cmd.Parameters("@DsCPF").Value = .DsCPF
            Else
                cmd.Parameters("@DsCPF").Value = String.Empty
            End If
            If Not UsuarioExternoBO.IdUsuarioExterno = 0 Then
                cmd.Parameters("@IdUsuarioExterno").Value = UsuarioExternoBO.IdUsuarioExterno
            Else
                cmd.Parameters("@IdUsuarioExterno").Value = Convert.DBNull
            End If
            If Not UsuarioExternoBO.DsTelefone Is Nothing Then
                cmd.Parameters("@DsTelefone").Value = .DsTelefone
            Else
                cmd.Parameters("@DsTelefone").Value = String.Empty
            End If
        End With
        Try
            cmd.ExecuteNonQuery()
        Catch objException As SqlClient.SqlException
            Throw New BriviLio.Valor.Controlador.ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, objException), objException)
        Catch objException As Exception
            Throw objException
        End Try
    End Sub

    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef IdUsuarioExterno As Integer) Implements IUsuarioExternoDAL._excluir
        Dim cmd As Common.DbCommand
        ' The helper only declares @IdUsuarioExterno, and its value is assigned on the next line.
        ' Unlike the query methods, the parameter is bound even when the id is 0.
        cmd = _consultarComandoExcluir(BDados.Conexao, IdUsuarioExterno)

        cmd.Parameters("@IdUsuarioExterno").Value = IdUsuarioExterno
        Try
            cmd.ExecuteNonQuery()
        Catch objException As SqlClient.SqlException
            Throw New BriviLio.Valor.Controlador.ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, objException), objException)
        Catch objException As Exception
            Throw objException
        End Try
    End Sub

    ''' <summary>
    ''' ExecuteScalar returns Nothing when no row comes back, and Visual Basic treats Nothing as
    ''' equal to String.Empty. No row therefore gives False, while a first column of 1 becomes "1"
    ''' and gives True.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef IdUsuarioExterno As Integer) As Boolean Implements IUsuarioExternoDAL._existe
        Dim strSQL As String, blnResultado As String

        strSQL = UsuarioExternoDALSQL._existeSQLSelect(IdUsuarioExterno)

        Dim objCommand As New SqlClient.SqlCommand(strSQL, BDados.Conexao)
        With objCommand
            If IdUsuarioExterno <> 0 Then
                .Parameters.Add("@IdUsuarioExterno", SqlDbType.Int)
                .Parameters("@IdUsuarioExterno").Value = IdUsuarioExterno
            End If
        End With

        Try
            blnResultado = objCommand.ExecuteScalar
            If blnResultado <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch objException As SqlClient.SqlException
            Throw New BriviLio.Valor.Controlador.ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(objCommand, objException), objException)
        Catch objException As Exception
            Throw objException
        End Try
    End Function

    ''' <summary>
    ''' Runs a parameterless scalar query and returns the first column of the first row, converted
    ''' implicitly to Integer.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IUsuarioExternoDAL._consultarIdentificador
        Dim strSQL As String

        strSQL = UsuarioExternoDALSQL._consultarSQLSelectIdentificador()

        Dim objCommand As New SqlClient.SqlCommand(strSQL, BDados.Conexao)
        Try
            Return objCommand.ExecuteScalar()
        Catch objException As SqlClient.SqlException
            Throw New BriviLio.Valor.Controlador.ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(objCommand, objException), objException)
        Catch objException As Exception
            Throw objException
        End Try
    End Function


    ''' <summary>
    ''' Database NULL is mapped to 0, and any other scalar is returned as an Integer. As in _obter,
    ''' an id of 0 adds no parameter.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                                                         ByRef IdUsuarioExterno As Integer) As Integer Implements IUsuarioExternoDAL._obterNoCheckSum
        Dim strSQL As String
        strSQL = UsuarioExternoDALSQL._obterNoCheckSumSQLSelect(IdUsuarioExterno)

        Dim objCommand As New SqlClient.SqlCommand(strSQL, BDados.Conexao)
        With objCommand
            If IdUsuarioExterno <> 0 Then
                .Parameters.Add("@IdUsuarioExterno", SqlDbType.Int)
                .Parameters("@IdUsuarioExterno").Value = IdUsuarioExterno
            End If
        End With

        Try
            ' The first execution only tests for DBNull, and the second one supplies the value
            ' that is returned.
            If IsDBNull(objCommand.ExecuteScalar()) Then
                Return 0
            Else
                Return objCommand.ExecuteScalar()
            End If
        Catch objException As SqlClient.SqlException
            Throw New BriviLio.Valor.Controlador.ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(objCommand, objException), objException)
        Catch objException As Exception
            Throw objException
        End Try
    End Function

    ''' <summary>
    ''' Declared Friend so other code in the assembly can call it without going through the
    ''' interface. Blank CPF or phone values bind no parameter, matching the arguments given to
    ''' _criarUsuarioExternoSql, and an IdConexaoReferencia of 0 binds none either. Neither string
    ''' may be Nothing, since Trim is called on it.
    ''' </summary>
    Friend Sub _criarUsuarioExterno(ByRef BDados As BancoDeDados, ByVal IdConexaoReferencia As Integer, ByVal DsCPF As String, ByVal DsTelefone As String)
        Dim strSQL As String
        strSQL = UsuarioExternoDALSQL._criarUsuarioExternoSql(DsCPF, DsTelefone)

        Dim objCommand As New SqlClient.SqlCommand(strSQL, BDados.Conexao)
        With objCommand
            If IdConexaoReferencia <> 0 Then
                .Parameters.Add("@IdConexaoReferencia", SqlDbType.Int)
                .Parameters("@IdConexaoReferencia").Value = IdConexaoReferencia
            End If
            If DsCPF.Trim <> "" Then
                .Parameters.Add("@DsCPF", SqlDbType.VarChar)
                .Parameters("@DsCPF").Value = DsCPF
            End If
            If DsTelefone.Trim <> "" Then
                .Parameters.Add("@DsTelefone", SqlDbType.VarChar)
                .Parameters("@DsTelefone").Value = DsTelefone
            End If
        End With

        Try
            objCommand.ExecuteNonQuery()
        Catch objException As SqlClient.SqlException
            Throw New BriviLio.Valor.Controlador.ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(objCommand, objException), objException)
        Catch objException As Exception
            Throw objException
        End Try
    End Sub

    ''' <summary>
    ''' Forwards all four arguments unchanged to the Friend method, so both entry points behave the
    ''' same.
    ''' </summary>
    Private Sub IUsuarioExternoDAL__criarUsuarioExterno(ByRef BDados As BancoDeDados, ByVal IdConexaoReferencia As Integer, ByVal DsCPF As String, ByVal DsTelefone As String) Implements IUsuarioExternoDAL._criarUsuarioExterno
        _criarUsuarioExterno(BDados, IdConexaoReferencia, DsCPF, DsTelefone)
    End Sub
#End Region

#Region "Métodos auxiliares"
    ''' <summary>
    ''' Declares the three insert parameters without values, and _incluir fills them. The VarChar
    ''' size of 11 caps what is sent for CPF and phone, because SqlClient truncates longer strings
    ''' to the declared size; a 13-character phone goes out as its first 11 characters. The source
    ''' column names matter only when the command is used with a data adapter.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim strSQL As String
        Dim objCommand As SqlClient.SqlCommand
        strSQL = UsuarioExternoDALSQL._consultarSQLInsert

        objCommand = New SqlClient.SqlCommand(strSQL, conexao)

        objCommand.Parameters.Add("@DsCPF", SqlDbType.VarChar, 11, "DsCPF")
        objCommand.Parameters.Add("@IdUsuarioExterno", SqlDbType.Int, 10, "IdUsuarioExterno")
        objCommand.Parameters.Add("@DsTelefone", SqlDbType.VarChar, 11, "DsTelefone")
        Return objCommand
    End Function
    ''' <summary>
    ''' Uses the same parameter layout and sizes as the insert command, but with the update SQL, and
    ''' _alterar assigns the values.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim strSQL As String
        Dim objCommand As SqlClient.SqlCommand
        strSQL = UsuarioExternoDALSQL._consultarSQLUpdate

        objCommand = New SqlClient.SqlCommand(strSQL, conexao)

        objCommand.Parameters.Add("@DsCPF", SqlDbType.VarChar, 11, "DsCPF")
        objCommand.Parameters.Add("@IdUsuarioExterno", SqlDbType.Int, 10, "IdUsuarioExterno")
        objCommand.Parameters.Add("@DsTelefone", SqlDbType.VarChar, 11, "DsTelefone")
        Return objCommand
    End Function
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef IdUsuarioExterno As Integer) As Common.DbCommand
        Dim strSQL As String
        Dim objCommand As SqlClient.SqlCommand
        strSQL = UsuarioExternoDALSQL._consultarSQLDelete

        objCommand = New SqlClient.SqlCommand(strSQL, conexao)
        objCommand.Parameters.Add("@IdUsuarioExterno", SqlDbType.Int, 10, "IdUsuarioExterno")
        Return objCommand
    End Function
#End Region

End Class
