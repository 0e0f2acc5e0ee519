''' <summary>
''' Runs SQL Server reads and writes for carrier product records on the connection held by a
''' BancoDeDados object, implementing IProdutoTransportadorDAL. Each method takes its SQL text from
''' ProdutoTransportadorDALSQL, wraps it in a SqlCommand on BDados.Conexao, binds parameters, then
''' executes it. Read methods add a parameter only for filters that carry a value, while insert and
''' update use prebuilt commands that always declare all five column parameters. Every SQL Server
''' error is rethrown as ExecuteSqlException, with text merged from the command and the error and
''' the original kept as inner exception. No method opens or closes the connection, so
''' BDados.Conexao must already be an open SqlConnection.
''' </summary>
Public Class ProdutoTransportadorDALSqlServer
    Implements IProdutoTransportadorDAL

#Region " Metodos Especializados "

    ''' <summary>
    ''' Returns an open reader over the matching rows; the caller owns it and must close it before
    ''' running another command on the same connection.
    ''' </summary>
    Protected Function _consultar(ByRef BDados As BancoDeDados, Optional CdProdutoTransportador As Integer = 0, Optional DsEan13 As String = "", Optional DsNCM As String = "", Optional NmProdutoTransportador As String = "", Optional NoTipo As Integer = 0) As System.Data.Common.DbDataReader Implements IProdutoTransportadorDAL._consultar
        Dim SQL As String = ProdutoTransportadorDALSQL._consultarSQLSelect(CdProdutoTransportador, DsEan13, DsNCM, NmProdutoTransportador, NoTipo)
        Dim cmd As New SqlClient.SqlCommand(SQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        ' Zero means no code filter, so no parameter is added; with CdProdutoTransportador = 42
        ' the parameter is bound as Int 42.
        If CdProdutoTransportador <> 0 Then
            With cmd
                .Parameters.Add("@CdProdutoTransportador", SqlDbType.Int)
                .Parameters.Item("@CdProdutoTransportador").Value = CdProdutoTransportador
            End With
        End If

        ' Blank or whitespace-only text counts as no filter: "  " adds nothing, while " 7891" is
        ' bound untrimmed as " 7891".
        If DsEan13.Trim <> "" Then
            With cmd
                .Parameters.Add("@DsEan13", SqlDbType.VarChar)
                .Parameters.Item("@DsEan13").Value = DsEan13
            End With
        End If

        If DsNCM.Trim <> "" Then
            With cmd
                .Parameters.Add("@DsNCM", SqlDbType.VarChar)
                .Parameters.Item("@DsNCM").Value = DsNCM
            End With
        End If

        If NmProdutoTransportador.Trim <> "" Then
            With cmd
                .Parameters.Add("@NmProdutoTransportador", SqlDbType.VarChar)
                .Parameters.Item("@NmProdutoTransportador").Value = NmProdutoTransportador
            End With
        End If

        ' NoTipo follows the code's rule: zero skips the filter, so a type value of 0 cannot be
        ' searched for through this method.
        If NoTipo <> 0 Then
            With cmd
                .Parameters.Add("@NoTipo", SqlDbType.Int)
                .Parameters.Item("@NoTipo").Value = NoTipo
            End With
        End If

        Try
            Return cmd.ExecuteReader
        Catch ex As SqlClient.SqlException
            ' The merged text carries the SQL and its bound parameter values, so the failing call
            ' can be reproduced from the message alone.
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            ' Anything that is not a SqlException, such as an InvalidOperationException from a
            ' closed connection, keeps its type.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads a single record by code; as in _consultar, a zero code binds no parameter and the
    ''' reader returned must be closed by the caller.
    ''' </summary>
    Protected Function _obter(ByRef BDados As BancoDeDados, ByRef CdProdutoTransportador As Integer) As System.Data.Common.DbDataReader Implements IProdutoTransportadorDAL._obter
        Dim SQL As String = ProdutoTransportadorDALSQL._obterSQLSelect(CdProdutoTransportador)
        Dim cmd As New SqlClient.SqlCommand(SQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        If CdProdutoTransportador <> 0 Then
            With cmd
                .Parameters.Add("@CdProdutoTransportador", SqlDbType.Int)
                .Parameters.Item("@CdProdutoTransportador").Value = CdProdutoTransportador
            End With
        End If

        Try
            Return cmd.ExecuteReader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Inserts one record from the business object using the command from _consultarComandoIncluir,
    ''' whose five parameters always exist, so each one must be given a value here before execution.
    ''' </summary>
    Protected Sub _incluir(ByRef BDados As BancoDeDados, ByRef ProdutoTransportadorBO As ProdutoTransportadorBO) Implements IProdutoTransportadorDAL._incluir
        Dim cmd As System.Data.Common.DbCommand = Me._consultarComandoIncluir(BDados.Conexao)
        With ProdutoTransportadorBO
            ' A zero code is sent as DBNull rather than 0.
            If .CdProdutoTransportador <> 0 Then
                cmd.Parameters.Item("@Cd_ProdutoTransportador").Value = .CdProdutoTransportador
            Else
                cmd.Parameters.Item("@Cd_ProdutoTransportador").Value = Convert.DBNull
            End If
            ' Missing strings become empty strings, so the three text columns never receive NULL
            ' from this method.
            If Not .DsEan13 Is Nothing Then
                cmd.Parameters.Item("@Ds_Ean13").Value = .DsEan13
            Else
                cmd.Parameters.Item("@Ds_Ean13").Value = String.Empty
            End If
            If Not .DsNCM Is Nothing Then
                cmd.Parameters.Item("@Ds_NCM").Value = .DsNCM
            Else
                cmd.Parameters.Item("@Ds_NCM").Value = String.Empty
            End If
            If Not .NmProdutoTransportador Is Nothing Then
                cmd.Parameters.Item("@Nm_ProdutoTransportador").Value = .NmProdutoTransportador
            Else
                cmd.Parameters.Item("@Nm_ProdutoTransportador").Value = String.Empty
            End If
            ' NoTipo is sent as DBNull only when it already holds DBNull; any other value,
            ' including 0, is sent as is.
            If Not IsDBNull(.NoTipo) Then
                cmd.Parameters.Item("@No_Tipo").Value = .NoTipo
            Else
                cmd.Parameters.Item("@No_Tipo").Value = Convert.DBNull
            End If
        End With
        Try
            ' The affected-row count is discarded, so an insert that writes no row is not
            ' reported.
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Updates a record with the same value rules as _incluir, so an updated row stores missing
    ''' text and zero codes the same way an inserted one does.
    ''' </summary>
    Protected Sub _alterar(ByRef BDados As BancoDeDados, ByRef ProdutoTransportadorBO As ProdutoTransportadorBO) Implements IProdutoTransportadorDAL._alterar
        Dim cmd As System.Data.Common.DbCommand = Me._consultarComandoAtualizar(BDados.Conexao)
        With ProdutoTransportadorBO
            If .CdProdutoTransportador <> 0 Then
                cmd.Parameters.Item("@Cd_ProdutoTransportador").Value = .CdProdutoTransportador
            Else
                cmd.Parameters.Item("@Cd_ProdutoTransportador").Value = Convert.DBNull
            End If
            If Not .DsEan13 Is Nothing Then
                cmd.Parameters.Item("@Ds_Ean13").Value = .DsEan13
            Else
                cmd.Parameters.Item("@Ds_Ean13").Value = String.Empty
            End If
            If Not .DsNCM Is Nothing Then
                cmd.Parameters.Item("@Ds_NCM").Value = .DsNCM
            Else
                cmd.Parameters.Item("@Ds_NCM").Value = String.Empty
            End If
            If Not .NmProdutoTransportador Is Nothing Then
                cmd.Parameters.Item("@Nm_ProdutoTransportador").Value = .NmProdutoTransportador
            Else
                cmd.Parameters.Item("@Nm_ProdutoTransportador").Value = String.Empty
            End If
            If Not IsDBNull(.NoTipo) Then
                cmd.Parameters.Item("@No_Tipo").Value = .NoTipo
            Else
                cmd.Parameters.Item("@No_Tipo").Value = Convert.DBNull
            End If
        End With
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by code; the command comes with its parameter declared but empty, and the value is
    ''' assigned on the next line.
    ''' </summary>
    Protected Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdProdutoTransportador As Integer) Implements IProdutoTransportadorDAL._excluir
        Dim cmd As System.Data.Common.DbCommand = Me._consultarComandoExcluir(BDados.Conexao, CdProdutoTransportador)
        cmd.Parameters.Item("@Cd_ProdutoTransportador").Value = CdProdutoTransportador
        Try
            ' The row count is not checked, so deleting a code that does not exist completes
            ' without error.
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether a record exists by turning the scalar result into text.
    ''' </summary>
    Protected Function _existe(ByRef BDados As BancoDeDados, ByRef CdProdutoTransportador As Integer) As Boolean Implements IProdutoTransportadorDAL._existe
        Dim SQL As String = ProdutoTransportadorDALSQL._existeSQLSelect(CdProdutoTransportador)
        Dim cmd As New SqlClient.SqlCommand(SQL, CType(BDados.Conexao, SqlClient.SqlConnection))
        Dim Resultado As String

        If CdProdutoTransportador <> 0 Then
            With cmd
                .Parameters.Add("@CdProdutoTransportador", SqlDbType.Int)
                .Parameters.Item("@CdProdutoTransportador").Value = CdProdutoTransportador
            End With
        End If

        Try
            ' No row makes ExecuteScalar return Nothing, which CStr turns into an empty string and
            ' so False; a result of 5 becomes "5" and gives True.
            Resultado = CStr(cmd.ExecuteScalar)
            If Resultado <> String.Empty Then Return True
            Return False
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs a parameterless query and returns the first column of the first row converted to Int32.
    ''' </summary>
    Protected Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IProdutoTransportadorDAL._consultarIdentificador
        Dim SQL As String = ProdutoTransportadorDALSQL._consultarSQLSelectIdentificador()
        Dim cmd As New SqlClient.SqlCommand(SQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        Try
            Return CType(cmd.ExecuteScalar, Int32)
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the checksum number of one record, or 0 when there is none.
    ''' </summary>
    Protected Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdProdutoTransportador As Integer) As Integer Implements IProdutoTransportadorDAL._obterNoCheckSum
        Dim SQL As String = ProdutoTransportadorDALSQL._obterNoCheckSumSQLSelect(CdProdutoTransportador)
        Dim cmd As New SqlClient.SqlCommand(SQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        If CdProdutoTransportador <> 0 Then
            With cmd
                .Parameters.Add("@CdProdutoTransportador", SqlDbType.Int)
                .Parameters.Item("@CdProdutoTransportador").Value = CdProdutoTransportador
            End With
        End If

        Try
            ' A DBNull result gives 0; no row makes ExecuteScalar return Nothing, which CType also
            ' converts to 0.
            If IsDBNull(cmd.ExecuteScalar) Then Return 0
            Return CType(cmd.ExecuteScalar, Integer)
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region " Metodos privados "

    ''' <summary>
    ''' Builds the insert command with all five parameters declared but no values; _incluir fills
    ''' them. The fourth argument names the source column, which only data adapters use.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim SQL As String = ProdutoTransportadorDALSQL._consultarSQLInsert
        Dim cmd As New SqlClient.SqlCommand(SQL, CType(conexao, SqlClient.SqlConnection))

        cmd.Parameters.Add("@Cd_ProdutoTransportador", SqlDbType.Int, 10, "Cd_ProdutoTransportador")
        ' String values longer than the declared size (13, 8 and 50 characters) are cut to that
        ' size when sent, so a 14-character EAN is stored as its first 13.
        cmd.Parameters.Add("@Ds_Ean13", SqlDbType.VarChar, 13, "Ds_Ean13")
        cmd.Parameters.Add("@Ds_NCM", SqlDbType.VarChar, 8, "Ds_NCM")
        cmd.Parameters.Add("@Nm_ProdutoTransportador", SqlDbType.VarChar, 50, "Nm_ProdutoTransportador")
        cmd.Parameters.Add("@No_Tipo", SqlDbType.Int, 10, "No_Tipo")

        Return cmd
    End Function

    ''' <summary>
    ''' Same parameter layout as the insert command, so _alterar can fill both the same way.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim SQL As String = ProdutoTransportadorDALSQL._consultarSQLUpdate
        Dim cmd As New SqlClient.SqlCommand(SQL, CType(conexao, SqlClient.SqlConnection))

        cmd.Parameters.Add("@Cd_ProdutoTransportador", SqlDbType.Int, 10, "Cd_ProdutoTransportador")
        cmd.Parameters.Add("@Ds_Ean13", SqlDbType.VarChar, 13, "Ds_Ean13")
        cmd.Parameters.Add("@Ds_NCM", SqlDbType.VarChar, 8, "Ds_NCM")
        cmd.Parameters.Add("@Nm_ProdutoTransportador", SqlDbType.VarChar, 50, "Nm_ProdutoTransportador")
        cmd.Parameters.Add("@No_Tipo", SqlDbType.Int, 10, "No_Tipo")

        Return cmd
    End Function

    ''' <summary>
    ''' Builds the delete command with only the code parameter; its value is set by _excluir.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdProdutoTransportador As Integer) As System.Data.Common.DbCommand
        Dim SQL As String = ProdutoTransportadorDALSQL._consultarSQLDelete
        Dim cmd As New SqlClient.SqlCommand(SQL, CType(conexao, SqlClient.SqlConnection))
        cmd.Parameters.Add("@Cd_ProdutoTransportador", SqlDbType.Int, 10, "Cd_ProdutoTransportador")
        Return cmd
    End Function

#End Region

End Class
