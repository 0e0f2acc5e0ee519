' Implements the ITipoCtrcDAL data access operations against SQL Server. Each operation gets its
' SQL text from TipoCtrcDALSQL, builds a SqlCommand on the shared BDados.Conexao, binds integer
' keys or TipoCtrcBO fields as parameters, and then runs it as a reader, scalar or non-query. The
' write and checksum-update operations take a command from the builder functions in the second
' region, which declare the parameters by name; the caller then fills only their values. No method
' opens or closes the connection, so BDados.Conexao must already be open. Every SqlException is
' rethrown as ExecuteSqlException, carrying the SQL and its parameters.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

Public Class TipoCtrcDALSqlServer
    Implements ITipoCtrcDAL

#Region "Metodos Privados de Acesso ao SQLServer"
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoCtrc As Integer = 0) As System.Data.Common.DbDataReader Implements ITipoCtrcDAL._consultar

        Dim strSQL As String = TipoCtrcDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdTipoCtrc)
        Dim sqlComando As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        ' For an Integer, Nothing is 0, so this test binds the parameter only for a nonzero code.
        If CdPessoaUsuaria <> Nothing Then
            With sqlComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdTipoCtrc <> Nothing Then
            With sqlComando
                .Parameters.Add("@CdTipoCtrc", SqlDbType.Int)
                .Parameters("@CdTipoCtrc").Value = CdTipoCtrc
            End With
        End If

        Try
            Return sqlComando.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Works like _consultar but with the text from _obterSQLSelect, returning an open reader on
    ''' the shared connection. The same zero-means-absent rule applies to both keys, so a caller
    ''' wanting one row should pass both codes as nonzero.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer,
          ByRef CdTipoCtrc As Integer) As System.Data.Common.DbDataReader Implements ITipoCtrcDAL._obter

        Dim strSQL As String = TipoCtrcDALSQL._obterSQLSelect(CdPessoaUsuaria, CdTipoCtrc)
        Dim sqlComando As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With sqlComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdTipoCtrc <> Nothing Then
            With sqlComando
                .Parameters.Add("@CdTipoCtrc", SqlDbType.Int)
                .Parameters("@CdTipoCtrc").Value = CdTipoCtrc
            End With
        End If

        Try
            Return sqlComando.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Inserts one row from TipoCtrcBO. _consultarComandoIncluir has already declared all seven
    ''' parameters, so each parameter name below must match one declared there, or the indexer
    ''' lookup fails.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoCtrcBO As TipoCtrcBO) Implements ITipoCtrcDAL._incluir
        With BDados
            Dim sqlComando As System.Data.Common.DbCommand = _consultarComandoIncluir(.Conexao)
            With sqlComando
                With TipoCtrcBO
                    ' Fields tested with IsDBNull are passed as they are unless they hold DBNull.
                    ' Integer keys tested against Nothing turn 0 into NULL, so CdTipoCtrc = 0
                    ' inserts NULL. String fields that are Nothing also become NULL.
                    If Not IsDBNull(.CdModelo) Then
                        sqlComando.Parameters("@Cd_Modelo").Value = .CdModelo
                    Else
                        sqlComando.Parameters("@Cd_Modelo").Value = System.Convert.DBNull
                    End If
                    If .CdPessoaUsuaria <> Nothing Then
                        sqlComando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                    Else
                        sqlComando.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
                    End If
                    If Not IsDBNull(.CdSubSerie) Then
                        sqlComando.Parameters("@Cd_SubSerie").Value = .CdSubSerie
                    Else
                        sqlComando.Parameters("@Cd_SubSerie").Value = System.Convert.DBNull
                    End If
                    If .CdTipoCtrc <> Nothing Then
                        sqlComando.Parameters("@Cd_TipoCtrc").Value = .CdTipoCtrc
                    Else
                        sqlComando.Parameters("@Cd_TipoCtrc").Value = System.Convert.DBNull
                    End If
                    ' Ds_Serie is declared with size 1 and Ds_TipoCtrc with size 30, so longer
                    ' strings are cut to those lengths when sent.
                    If Not .DsSerie Is Nothing Then
                        sqlComando.Parameters("@Ds_Serie").Value = .DsSerie
                    Else
                        sqlComando.Parameters("@Ds_Serie").Value = System.Convert.DBNull
                    End If
                    If Not .DsTipoCtrc Is Nothing Then
                        sqlComando.Parameters("@Ds_TipoCtrc").Value = .DsTipoCtrc
                    Else
                        sqlComando.Parameters("@Ds_TipoCtrc").Value = System.Convert.DBNull
                    End If
                    If Not IsDBNull(.IcSincronizado) Then
                        sqlComando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                    Else
                        sqlComando.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
                    End If
                End With
                Try
                    .ExecuteNonQuery()
                Catch ex As SqlException
                    Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComando, ex), ex)
                Catch ex As Exception
                    Throw ex
                End Try
            End With
        End With
    End Sub
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoCtrcBO As TipoCtrcBO) Implements ITipoCtrcDAL._alterar
        With BDados
            Dim sqlComando As System.Data.Common.DbCommand = _consultarComandoAtualizar(.Conexao)
            With sqlComando
                With TipoCtrcBO
                    If Not IsDBNull(.CdModelo) Then
                        sqlComando.Parameters("@Cd_Modelo").Value = .CdModelo
                    Else
                        sqlComando.Parameters("@Cd_Modelo").Value = System.Convert.DBNull
                    End If
                    If .CdPessoaUsuaria <> Nothing Then
                        sqlComando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                    Else
                        sqlComando.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
                    End If
                    If Not IsDBNull(.CdSubSerie) Then
                        sqlComando.Parameters("@Cd_SubSerie").Value = .CdSubSerie
                    Else
                        sqlComando.Parameters("@Cd_SubSerie").Value = System.Convert.DBNull
                    End If
                    If .CdTipoCtrc <> Nothing Then
                        sqlComando.Parameters("@Cd_TipoCtrc").Value = .CdTipoCtrc
                    Else
                        sqlComando.Parameters("@Cd_TipoCtrc").Value = System.Convert.DBNull
                    End If
                    If Not .DsSerie Is Nothing Then
                        sqlComando.Parameters("@Ds_Serie").Value = .DsSerie
                    Else
                        sqlComando.Parameters("@Ds_Serie").Value = System.Convert.DBNull
                    End If
                    If Not .DsTipoCtrc Is Nothing Then
                        sqlComando.Parameters("@Ds_TipoCtrc").Value = .DsTipoCtrc
                    Else
                        sqlComando.Parameters("@Ds_TipoCtrc").Value = System.Convert.DBNull
                    End If
                    If Not IsDBNull(.IcSincronizado) Then
                        sqlComando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                    Else
                        sqlComando.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
                    End If
                End With
                Try
                    .ExecuteNonQuery()
                Catch ex As SqlException
                    Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComando, ex), ex)
                Catch ex As Exception
                    Throw ex
                End Try
            End With
        End With
    End Sub
    ''' <summary>
    ''' Deletes by the two keys. Unlike the insert and update paths, the keys are assigned directly
    ''' with no 0-to-NULL mapping, so a zero code is sent as 0.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCtrc As Integer) Implements ITipoCtrcDAL._excluir
        With BDados
            Dim sqlComando As System.Data.Common.DbCommand = _consultarComandoExcluir(.Conexao, CdPessoaUsuaria, CdTipoCtrc)
            With sqlComando
                .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
                .Parameters("@Cd_TipoCtrc").Value = CdTipoCtrc
                Try
                    .ExecuteNonQuery()
                Catch ex As SqlException
                    Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComando, ex), ex)
                Catch ex As Exception
                    Throw ex
                End Try
            End With
        End With
    End Sub
    ''' <summary>
    ''' Returns True when the existence query yields a non-empty value. ExecuteScalar's result is
    ''' converted to String. When no row comes back the result is Nothing, which VB string
    ''' comparison treats as equal to String.Empty, so the function keeps its default False. A row
    ''' returning 7 becomes "7" and gives True.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer,
                             ByRef CdTipoCtrc As Integer) As Boolean Implements ITipoCtrcDAL._existe
        Dim vExiste As String

        Dim strSQL As String = TipoCtrcDALSQL._existeSQLSelect(CdPessoaUsuaria, CdTipoCtrc)
        Dim sqlComando As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        ' As in _consultar, a zero key leaves its parameter out, and _existeSQLSelect builds the
        ' text from the same values.
        If CdPessoaUsuaria <> Nothing Then
            With sqlComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdTipoCtrc <> Nothing Then
            With sqlComando
                .Parameters.Add("@CdTipoCtrc", SqlDbType.Int)
                .Parameters("@CdTipoCtrc").Value = CdTipoCtrc
            End With
        End If

        Try
            vExiste = sqlComando.ExecuteScalar()
            If vExiste <> String.Empty Then _existe = True
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns the single value of the identifier query converted to Integer. An empty result
    ''' (Nothing) converts to 0. The query takes no parameters.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITipoCtrcDAL._consultarIdentificador
        Dim vMaxIdentificador As Integer
        Dim sSQL As String = TipoCtrcDALSQL._consultarSQLSelectIdentificador()
        Dim sqlComando As SqlCommand = New SqlCommand(sSQL, BDados.Conexao)
        Try
            vMaxIdentificador = sqlComando.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
        Return vMaxIdentificador
    End Function
    ''' <summary>
    ''' Returns the stored checksum value for one row as an Integer. A DBNull result maps to 0, and
    ''' an empty result (Nothing) also converts to 0.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCtrc As Integer) As Integer Implements ITipoCtrcDAL._obterNoCheckSum
        Dim strSQL As String = TipoCtrcDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdTipoCtrc)
        Dim sqlComando As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With sqlComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdTipoCtrc <> Nothing Then
            With sqlComando
                .Parameters.Add("@CdTipoCtrc", SqlDbType.Int)
                .Parameters("@CdTipoCtrc").Value = CdTipoCtrc
            End With
        End If

        Try
            ' The command is executed twice: the first result is only tested for DBNull, and the
            ' second execution supplies the returned value. Both runs see the same parameters.
            If (IsDBNull(sqlComando.ExecuteScalar())) Then
                Return 0
            Else
                Return sqlComando.ExecuteScalar
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Runs the row-level checksum update for the row keyed by TipoCtrcBO's two codes. Each zero
    ''' code is sent as NULL, as in _incluir.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoCtrcBO As TipoCtrcBO) Implements ITipoCtrcDAL._atualizarCheckSumDeRegistroPAF
        With BDados
            Dim sqlComando As System.Data.Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(.Conexao)
            With sqlComando
                With TipoCtrcBO
                    If .CdPessoaUsuaria <> Nothing Then
                        sqlComando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                    Else
                        sqlComando.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
                    End If
                    If .CdTipoCtrc <> Nothing Then
                        sqlComando.Parameters("@Cd_TipoCtrc").Value = .CdTipoCtrc
                    Else
                        sqlComando.Parameters("@Cd_TipoCtrc").Value = System.Convert.DBNull
                    End If
                End With
                Try
                    .ExecuteNonQuery()
                Catch ex As SqlException
                    Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComando, ex), ex)
                Catch ex As Exception
                    Throw ex
                End Try
            End With
        End With
    End Sub
    ''' <summary>
    ''' Runs the table-level checksum update. Its command has no parameters, so it acts on whatever
    ''' the SQL from _selectUpDateCheckSumDeTabelaPAFSQL covers.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ITipoCtrcDAL._atualizarCheckSumDeTabelaPAF
        With BDados
            Dim sqlComando As System.Data.Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(.Conexao)
            With sqlComando
                Try
                    .ExecuteNonQuery()
                Catch ex As SqlException
                    Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComando, ex), ex)
                Catch ex As Exception
                    Throw ex
                End Try
            End With
        End With
    End Sub
    ''' <summary>
    ''' Reports the table checksum as valid only when the validation query returns 0. Any other
    ''' scalar leaves ret False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ITipoCtrcDAL._validarCheckSumDeTabelaPAF
        Dim strSQL As String = TipoCtrcDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim sqlComando As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        Dim ret As Boolean = False
        Try
            If sqlComando.ExecuteScalar = 0 Then
                ret = True
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' Validates one row's checksum. The parameters are declared here instead of in a builder, with
    ''' 0 keys sent as NULL, and ret keeps its default False unless the query returns 0.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoCtrcBO As TipoCtrcBO) As Boolean Implements ITipoCtrcDAL._validarCheckSumDeRegistroPAF
        Dim strSQL As String = TipoCtrcDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim sqlComando As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)
        sqlComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        sqlComando.Parameters.Add("@Cd_TipoCtrc", SqlDbType.Int, 10, "Cd_TipoCtrc")
        With TipoCtrcBO
            If .CdPessoaUsuaria <> Nothing Then
                sqlComando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                sqlComando.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            If .CdTipoCtrc <> Nothing Then
                sqlComando.Parameters("@Cd_TipoCtrc").Value = .CdTipoCtrc
            Else
                sqlComando.Parameters("@Cd_TipoCtrc").Value = System.Convert.DBNull
            End If
        End With

        Dim ret As Boolean
        Try
            If sqlComando.ExecuteScalar = 0 Then ret = True
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
        Return ret
    End Function

#End Region

#Region "Metodos Privados Comandos"

    ''' <summary>
    ''' Builds the insert command with all seven parameters declared but no values; _incluir assigns
    ''' the values. The fourth argument only names a source column for data-adapter use and does not
    ''' set a value.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim SQLInsert As String = TipoCtrcDALSQL._consultarSQLInsert()
        Dim SQLComando As SqlCommand = New SqlCommand(SQLInsert, conexao)

        'Adiciona Parâmetros
        SQLComando.Parameters.Add("@Cd_Modelo", SqlDbType.Int, 10, "Cd_Modelo")
        SQLComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        SQLComando.Parameters.Add("@Cd_SubSerie", SqlDbType.Int, 10, "Cd_SubSerie")
        SQLComando.Parameters.Add("@Cd_TipoCtrc", SqlDbType.Int, 10, "Cd_TipoCtrc")
        SQLComando.Parameters.Add("@Ds_Serie", SqlDbType.VarChar, 1, "Ds_Serie")
        SQLComando.Parameters.Add("@Ds_TipoCtrc", SqlDbType.VarChar, 30, "Ds_TipoCtrc")
        SQLComando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return SQLComando
    End Function
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim SQLInsert As String = TipoCtrcDALSQL._consultarSQLUpdate()
        Dim SQLComando As SqlCommand = New SqlCommand(SQLInsert, conexao)

        'Adiciona Parâmetros
        SQLComando.Parameters.Add("@Cd_Modelo", SqlDbType.Int, 10, "Cd_Modelo")
        SQLComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        SQLComando.Parameters.Add("@Cd_SubSerie", SqlDbType.Int, 10, "Cd_SubSerie")
        SQLComando.Parameters.Add("@Cd_TipoCtrc", SqlDbType.Int, 10, "Cd_TipoCtrc")
        SQLComando.Parameters.Add("@Ds_Serie", SqlDbType.VarChar, 1, "Ds_Serie")
        SQLComando.Parameters.Add("@Ds_TipoCtrc", SqlDbType.VarChar, 30, "Ds_TipoCtrc")
        SQLComando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return SQLComando
    End Function
    ''' <summary>
    ''' Declares only the two key parameters for the delete text. The key arguments are not used
    ''' here; _excluir assigns the values afterwards.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection,
                                              ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCtrc As Integer) As System.Data.Common.DbCommand
        Dim strSQL As String = TipoCtrcDALSQL._consultarSQLDelete()
        Dim sqlComando As SqlCommand = New SqlCommand(strSQL, conexao)

        sqlComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        sqlComando.Parameters.Add("@Cd_TipoCtrc", SqlDbType.Int, 10, "Cd_TipoCtrc")

        Return sqlComando
    End Function
    ''' <summary>
    ''' Declares the two key parameters for the row checksum update; _atualizarCheckSumDeRegistroPAF
    ''' fills them.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sSQL As String = TipoCtrcDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim comando As SqlCommand = New SqlCommand(sSQL, conexao)
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_TipoCtrc", SqlDbType.Int, 10, "Cd_TipoCtrc")
        Return comando
    End Function
    ''' <summary>
    ''' Returns the table checksum update command with no parameters, since that statement is not
    ''' tied to one row.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sSQL As String = TipoCtrcDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Return New SqlCommand(sSQL, conexao)
    End Function

#End Region

End Class
