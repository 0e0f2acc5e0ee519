' Data access for registered items on SQL Server, behind IMFDItensCadastradosDAL. Each member
' takes its SQL text from MFDItensCadastradosDALSQL and builds a SqlCommand on the open connection
' held in BancoDeDados. It binds either @Codigo or the fields of an MFDItensCadastradosBO, then
' executes the command. Reads hand back an open DbDataReader, while inserts, updates and deletes
' get their typed parameters from the private command builders at the end of the class. A
' SqlException is wrapped in ExecuteSqlException with text built by MergeSqlEParametro from the
' command and the error, and other exceptions are rethrown.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

Public Class MFDItensCadastradosDALSqlServer
    Implements IMFDItensCadastradosDAL

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal Codigo As String = "") As Common.DbDataReader Implements IMFDItensCadastradosDAL._consultar

        Dim sql As String
        sql = MFDItensCadastradosDALSQL._consultarSQLSelect(Codigo)

        Dim selectCommand As New SqlClient.SqlCommand(sql, BDados.Conexao)

        ' A code such as "   " trims to empty, so it is not bound, although the untrimmed value
        ' was still passed to the SQL builder.
        If (Codigo.Trim() <> "") Then
            With selectCommand
                .Parameters.Add("@Codigo", SqlDbType.VarChar)
                .Parameters("@Codigo").Value = Codigo
            End With
        End If

        Try
            Return selectCommand.ExecuteReader()
        Catch ex As SqlException
            ' The wrapper carries the command text merged with the error, so a failure shows which
            ' statement and values were sent.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(selectCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Same binding rule as _consultar, but with the single-item SQL from _obterSQLSelect; the
    ''' returned reader is likewise left open for the caller.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef Codigo As String) As Common.DbDataReader Implements IMFDItensCadastradosDAL._obter

        Dim sql As String
        sql = MFDItensCadastradosDALSQL._obterSQLSelect(Codigo)

        Dim selectCommand As New SqlClient.SqlCommand(sql, BDados.Conexao)
        If (Codigo.Trim() <> "") Then
            With selectCommand
                .Parameters.Add("@Codigo", SqlDbType.VarChar)
                .Parameters("@Codigo").Value = Codigo
            End With
        End If

        Try
            Return selectCommand.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(selectCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Codigo, Descricao and UnidMedida become DBNull when they are Nothing. IcSincronizado and
    ''' IDCodigoItem become DBNull only when they already hold DBNull, so any other value they hold
    ''' is passed through unchanged.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef MFDItensCadastradosBO As MFDItensCadastradosBO) Implements IMFDItensCadastradosDAL._incluir

        Dim comando As Common.DbCommand
        comando = _consultarComandoIncluir(BDados.Conexao)

        With MFDItensCadastradosBO
            If (Not .Codigo Is Nothing) Then
                comando.Parameters("@Codigo").Value = .Codigo
            Else
                comando.Parameters("@Codigo").Value = Convert.DBNull
            End If
            If (Not .Descricao Is Nothing) Then
                comando.Parameters("@Descricao").Value = .Descricao
            Else
                comando.Parameters("@Descricao").Value = Convert.DBNull
            End If
            If (Not IsDBNull(.IcSincronizado)) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If (Not IsDBNull(.IDCodigoItem)) Then
                comando.Parameters("@IDCodigoItem").Value = .IDCodigoItem
            Else
                comando.Parameters("@IDCodigoItem").Value = Convert.DBNull
            End If
            If (Not .UnidMedida Is Nothing) Then
                comando.Parameters("@UnidMedida").Value = .UnidMedida
            Else
                comando.Parameters("@UnidMedida").Value = Convert.DBNull
            End If
        End With

        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Binds exactly the same five parameters as _incluir but runs the update SQL, so both SQL
    ''' texts must use the same parameter names.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef MFDItensCadastradosBO As MFDItensCadastradosBO) Implements IMFDItensCadastradosDAL._alterar

        Dim comando As Common.DbCommand
        comando = _consultarComandoAtualizar(BDados.Conexao)

        With MFDItensCadastradosBO
            If (Not .Codigo Is Nothing) Then
                comando.Parameters("@Codigo").Value = .Codigo
            Else
                comando.Parameters("@Codigo").Value = Convert.DBNull
            End If
            If (Not .Descricao Is Nothing) Then
                comando.Parameters("@Descricao").Value = .Descricao
            Else
                comando.Parameters("@Descricao").Value = Convert.DBNull
            End If
            If (Not IsDBNull(.IcSincronizado)) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If (Not IsDBNull(.IDCodigoItem)) Then
                comando.Parameters("@IDCodigoItem").Value = .IDCodigoItem
            Else
                comando.Parameters("@IDCodigoItem").Value = Convert.DBNull
            End If
            If (Not .UnidMedida Is Nothing) Then
                comando.Parameters("@UnidMedida").Value = .UnidMedida
            Else
                comando.Parameters("@UnidMedida").Value = Convert.DBNull
            End If
        End With

        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef Codigo As String) Implements IMFDItensCadastradosDAL._excluir

        Dim comando As Common.DbCommand

        comando = _consultarComandoExcluir(BDados.Conexao, Codigo)
        comando.Parameters("@Codigo").Value = Codigo

        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' The scalar result is assigned to a String. When no row comes back, the result is Nothing,
    ''' which Visual Basic treats as equal to String.Empty, so the method returns False. A row that
    ''' returns "A1" gives True.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef Codigo As String) As Boolean Implements IMFDItensCadastradosDAL._existe

        Dim sql As String
        sql = MFDItensCadastradosDALSQL._existeSQLSelect(Codigo)

        Dim selectCommand As New SqlClient.SqlCommand(sql, BDados.Conexao)
        If (Codigo.Trim() <> "") Then
            With selectCommand
                .Parameters.Add("@Codigo", SqlDbType.VarChar)
                .Parameters("@Codigo").Value = Codigo
            End With
        End If

        Try
            Dim retorno As String
            retorno = selectCommand.ExecuteScalar
            If (retorno <> String.Empty) Then
                Return True
            End If
            Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(selectCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' The scalar Object is converted implicitly to Integer on return, and a Nothing result (no
    ''' rows) converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IMFDItensCadastradosDAL._consultarIdentificador

        Dim sql As String
        sql = MFDItensCadastradosDALSQL._consultarSQLSelectIdentificador()

        Dim selectCommand As New SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            Return selectCommand.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(selectCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef Codigo As String) As Integer Implements IMFDItensCadastradosDAL._obterNoCheckSum

        Dim sql As String
        sql = MFDItensCadastradosDALSQL._obterNoCheckSumSQLSelect(Codigo)

        Dim selectCommand As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If (Codigo.Trim() <> "") Then
            With selectCommand
                .Parameters.Add("@Codigo", SqlDbType.VarChar)
                .Parameters("@Codigo").Value = Codigo
            End With
        End If

        Try

            ' The query runs twice. The first run only tests for DBNull and turns that case into
            ' 0, and the second run supplies the value that is converted to Integer.
            If IsDBNull(selectCommand.ExecuteScalar()) Then
                Return 0
            Else
                Return selectCommand.ExecuteScalar()
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(selectCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' This overload takes no code and runs the delete-all SQL with no parameters, so it clears
    ''' every row the statement covers.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados) Implements IMFDItensCadastradosDAL._excluir

        Dim sql As String
        sql = MFDItensCadastradosDALSQL._apagarTodosSQL()

        Dim comando As New SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Declares the typed parameters that _incluir fills by name. The VarChar lengths of 50, 255
    ''' and 3 set the declared sizes for Codigo, Descricao and UnidMedida. The last argument of each
    ''' call names the source column used when a data adapter maps rows.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim sql As String = MFDItensCadastradosDALSQL._consultarSQLInsert()

        Dim comando = New SqlClient.SqlCommand(sql, conexao)

        With comando
            .Parameters.Add("@Codigo", SqlDbType.VarChar, 50, "Codigo")
            .Parameters.Add("@Descricao", SqlDbType.VarChar, 255, "Descricao")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@IDCodigoItem", SqlDbType.Int, 10, "IDCodigoItem")
            .Parameters.Add("@UnidMedida", SqlDbType.VarChar, 3, "UnidMedida")
        End With

        Return comando

    End Function

    ''' <summary>
    ''' Declares the same parameter set as _consultarComandoIncluir, so _alterar can reuse the
    ''' insert binding logic unchanged.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim sql As String = MFDItensCadastradosDALSQL._consultarSQLUpdate()

        Dim comando = New SqlClient.SqlCommand(sql, conexao)

        With comando
            .Parameters.Add("@Codigo", SqlDbType.VarChar, 50, "Codigo")
            .Parameters.Add("@Descricao", SqlDbType.VarChar, 255, "Descricao")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@IDCodigoItem", SqlDbType.Int, 10, "IDCodigoItem")
            .Parameters.Add("@UnidMedida", SqlDbType.VarChar, 3, "UnidMedida")
        End With

        Return comando

    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef Codigo As String) As Common.DbCommand

        Dim sql As String = MFDItensCadastradosDALSQL._consultarSQLDelete()

        Dim comando = New SqlClient.SqlCommand(sql, conexao)

        With comando
            .Parameters.Add("@Codigo", SqlDbType.VarChar, 50, "Codigo")
        End With

        Return comando

    End Function

End Class
