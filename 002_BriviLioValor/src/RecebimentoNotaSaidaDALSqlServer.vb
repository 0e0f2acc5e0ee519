' Data access for outgoing-note receipt records on SQL Server, built on ADO.NET commands against
' the open connection held by BancoDeDados. Each public operation asks RecebimentoNotaSaidaDALSQL
' for the statement text, binds values as named parameters, and runs it as a reader, a scalar or a
' non-query. Zero in any key field means "no value": read methods skip that parameter, and insert
' and update send DBNull for it. Every SqlException is rewrapped as ExecuteSqlException, with the
' original kept as the inner exception, while other exceptions propagate unchanged.
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Implements IRecebimentoNotaSaidaDAL. The class keeps no state of its own, so each call depends
''' only on its arguments and the connection inside BDados.
''' </summary>
Public Class RecebimentoNotaSaidaDALSqlServer
    Implements IRecebimentoNotaSaidaDAL

    ''' <summary>
    ''' Returns an open reader over the rows that match whichever of the four keys are non-zero.
    ''' Optional parameters defaulting to Nothing become 0 for Integer and Byte, so an omitted key
    ''' adds no parameter. The caller owns the reader and must close it, since the connection stays
    ''' busy until then.
    ''' </summary>
    Private Function [_consultar](ByRef BDados As BancoDeDados,
Optional ByVal CdPessoaUsuaria As Integer = Nothing,
Optional ByVal CdTipoNF As Byte = Nothing,
Optional ByVal NoNota As Integer = Nothing,
Optional ByVal NoRecebimento As Integer = Nothing) As Common.DbDataReader Implements IRecebimentoNotaSaidaDAL._consultar

        Dim SQL As String
        ' The same arguments go to the SQL builder. The parameters bound below must match the
        ' placeholders it emits, because SQL Server raises an error for a referenced parameter
        ' that has no value.
        SQL = RecebimentoNotaSaidaDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdTipoNF, NoNota, NoRecebimento)
        Dim Cmd As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        ' CdTipoNF is a Byte but is bound as SqlDbType.Int. The value is widened, so 5 is sent as
        ' the integer 5.
        If CdPessoaUsuaria <> 0 Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoNF <> 0 Then
            With Cmd
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        If NoNota <> 0 Then
            With Cmd
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If

        If NoRecebimento <> 0 Then
            With Cmd
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If

        ' ExecuteReader returns immediately with the reader positioned before the first row. No
        ' rows are read here.
        Try
            Dim objReader As SqlClient.SqlDataReader
            objReader = Cmd.ExecuteReader
            Return objReader
        Catch ex As SqlClient.SqlException
            ' The new message is built from the command and the server error, and the SqlException
            ' is kept as the inner exception so callers can still inspect its number and state.
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            ' A bare Throw rethrows with the original stack trace intact. Only SqlException is
            ' translated.
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Uses the same filtering pattern as _consultar but with a different statement from
    ''' _obterSQLSelect. The parameters are ByRef, yet none is assigned, so the caller's variables
    ''' come back unchanged.
    ''' </summary>
    Private Function [_obter](ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoNota As Integer, ByRef NoRecebimento As Integer) As Common.DbDataReader Implements IRecebimentoNotaSaidaDAL._obter

        Dim SQL As String
        SQL = RecebimentoNotaSaidaDALSQL._obterSQLSelect(CdPessoaUsuaria, CdTipoNF, NoNota, NoRecebimento)
        Dim Cmd As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoNF <> 0 Then
            With Cmd
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        If NoNota <> 0 Then
            With Cmd
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If

        If NoRecebimento <> 0 Then
            With Cmd
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If

        Try
            Dim objReader As SqlClient.SqlDataReader
            objReader = Cmd.ExecuteReader
            Return objReader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Inserts one row from the business object through the command prepared by
    ''' _consultarComandoIncluir. Each key that equals 0 is stored as NULL rather than 0, so an
    ''' object with NoRecebimento = 0 produces a NULL No_Recebimento column.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef RecebimentoNotaSaidaBO As RecebimentoNotaSaidaBO) Implements IRecebimentoNotaSaidaDAL._incluir

        Dim Cmd As Common.DbCommand
        Cmd = _consultarComandoIncluir(BDados.Conexao)

        ' Values are assigned to parameters that _consultarComandoIncluir already created. A
        ' parameter name here with no match in that method fails at the indexer before any SQL
        ' runs.
        With RecebimentoNotaSaidaBO
            If .CdPessoaUsuaria <> 0 Then
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .CdTipoNF <> 0 Then
                Cmd.Parameters("@Cd_TipoNF").Value = .CdTipoNF
            Else
                Cmd.Parameters("@Cd_TipoNF").Value = Convert.DBNull
            End If

            ' This flag is tested with IsDBNull instead of against zero. A false or zero value is
            ' therefore sent as it is, and only a DBNull value becomes NULL.
            If Not IsDBNull(.IcSincronizado) Then
                Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If .NoNota <> 0 Then
                Cmd.Parameters("@No_Nota").Value = .NoNota
            Else
                Cmd.Parameters("@No_Nota").Value = Convert.DBNull
            End If

            If .NoRecebimento <> 0 Then
                Cmd.Parameters("@No_Recebimento").Value = .NoRecebimento
            Else
                Cmd.Parameters("@No_Recebimento").Value = Convert.DBNull
            End If

        End With

        ' Rows affected are not checked. An insert that touches nothing still returns normally.
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Mirrors _incluir but uses the statement from _consultarComandoAtualizar. The same
    ''' zero-to-NULL mapping applies, so the parameter names in both methods must stay in step with
    ''' their SQL.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef RecebimentoNotaSaidaBO As RecebimentoNotaSaidaBO) Implements IRecebimentoNotaSaidaDAL._alterar

        Dim Cmd As Common.DbCommand
        Cmd = _consultarComandoAtualizar(BDados.Conexao)

        With RecebimentoNotaSaidaBO
            If .CdPessoaUsuaria <> 0 Then
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .CdTipoNF <> 0 Then
                Cmd.Parameters("@Cd_TipoNF").Value = .CdTipoNF
            Else
                Cmd.Parameters("@Cd_TipoNF").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If .NoNota <> 0 Then
                Cmd.Parameters("@No_Nota").Value = .NoNota
            Else
                Cmd.Parameters("@No_Nota").Value = Convert.DBNull
            End If

            If .NoRecebimento <> 0 Then
                Cmd.Parameters("@No_Recebimento").Value = .NoRecebimento
            Else
                Cmd.Parameters("@No_Recebimento").Value = Convert.DBNull
            End If

        End With

        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Deletes by the full four-part key. Unlike the read methods, it binds every key
    ''' unconditionally, so a 0 is sent as 0 and never as NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoNota As Integer, ByRef NoRecebimento As Integer) Implements IRecebimentoNotaSaidaDAL._excluir

        Dim Cmd As Common.DbCommand
        ' The command method receives the key values but only declares the parameters. The values
        ' are assigned on the lines that follow.
        Cmd = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdTipoNF, NoNota, NoRecebimento)

        ' CdTipoNF is a Byte, and assigning it to an Int parameter widens it implicitly.
        Cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        Cmd.Parameters("@Cd_TipoNF").Value = CdTipoNF
        Cmd.Parameters("@No_Nota").Value = NoNota
        Cmd.Parameters("@No_Recebimento").Value = NoRecebimento

        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Reports whether a row matches the non-zero keys by running the scalar query from
    ''' _existeSQLSelect.
    ''' </summary>
    Private Function [_existe](ByRef BDados As BancoDeDados,
ByRef CdPessoaUsuaria As Integer,
ByRef CdTipoNF As Byte,
ByRef NoNota As Integer,
ByRef NoRecebimento As Integer) As Boolean Implements IRecebimentoNotaSaidaDAL._existe

        Dim SQL As String
        SQL = RecebimentoNotaSaidaDALSQL._existeSQLSelect(CdPessoaUsuaria, CdTipoNF, NoNota, NoRecebimento)
        Dim Cmd As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoNF <> 0 Then
            With Cmd
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        If NoNota <> 0 Then
            With Cmd
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If

        If NoRecebimento <> 0 Then
            With Cmd
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If

        Try
            ' The scalar result is converted to String implicitly. If no row comes back,
            ' ExecuteScalar yields Nothing.
            Dim valor As String
            valor = Cmd.ExecuteScalar
            ' In VB, comparing Nothing with String.Empty counts as equal, so an empty result
            ' returns False. A first column of 7 becomes "7", which returns True.
            If valor <> String.Empty Then Return True
            Return False
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Runs a parameterless scalar query and returns its first column, converted implicitly to
    ''' Integer.
    ''' </summary>
    Private Function [_consultarIdentificador](ByRef BDados As BancoDeDados) As Integer Implements IRecebimentoNotaSaidaDAL._consultarIdentificador

        Dim SQL As String
        SQL = RecebimentoNotaSaidaDALSQL._consultarSQLSelectIdentificador
        Dim Cmd As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        Try
            ' The Object from ExecuteScalar is converted to Integer late-bound, so a result of 42
            ' returns 42.
            Return Cmd.ExecuteScalar
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Returns the integer scalar for the matching record, using the same optional-key binding as
    ''' the other read methods.
    ''' </summary>
    Private Function [_obterNoCheckSum](ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoNota As Integer, ByRef NoRecebimento As Integer) As Integer Implements IRecebimentoNotaSaidaDAL._obterNoCheckSum

        Dim SQL As String
        SQL = RecebimentoNotaSaidaDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdTipoNF, NoNota, NoRecebimento)
        Dim Cmd As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoNF <> 0 Then
            With Cmd
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        If NoNota <> 0 Then
            With Cmd
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If

        If NoRecebimento <> 0 Then
            With Cmd
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If

        Try
            ' The query runs once to test for DBNull and again to fetch the value. A NULL result
            ' yields New Integer, which is 0. A result of 123 runs the statement twice and returns
            ' 123.
            If IsDBNull(Cmd.ExecuteScalar) Then
                Return New Integer
            Else
                Return Cmd.ExecuteScalar
            End If
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Deletes using only three keys, with no receipt number, and takes its arguments ByVal. A key
    ''' that equals 0 is left unbound, following the same rule as the read methods.
    ''' </summary>
    Private Sub _excluirRecebimentoNotaSaida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Byte, ByVal NoNota As Integer) Implements IRecebimentoNotaSaidaDAL._excluirRecebimentoNotaSaida
        Dim SQL As String
        SQL = RecebimentoNotaSaidaDALSQL._excluirRecebimentoNotaSaidaSQL(CdPessoaUsuaria, CdTipoNF, NoNota)
        Dim Cmd As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        ' Parameter names here use the read-style form without underscores, such as
        ' @CdPessoaUsuaria, which differs from the @Cd_ names used by the insert, update and
        ' delete commands.
        If CdPessoaUsuaria <> 0 Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoNF <> 0 Then
            With Cmd
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        If NoNota <> 0 Then
            With Cmd
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If

        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Builds the insert command with its parameters declared but no values assigned. _incluir must
    ''' fill every parameter before executing it.
    ''' </summary>
    Private Function [_consultarComandoIncluir](ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim SQL As String
        SQL = RecebimentoNotaSaidaDALSQL._consultarSQLInsert
        Dim Cmd As New SqlClient.SqlCommand(SQL, conexao)

        With Cmd.Parameters
            ' This overload takes a name, a type, a size and a source column. The source column
            ' only affects adapter-driven updates, since the values are set by hand in this class.
            .Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
            ' Ic_Sincronizado is declared as Bit, so the value assigned in _incluir must convert
            ' to a boolean. DBNull is also accepted.
            .Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")
            .Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")
        End With

        Return Cmd
    End Function

    ''' <summary>
    ''' Declares the same five parameters as the insert command, so _alterar can use the same
    ''' assignment pattern. It only changes the SQL text.
    ''' </summary>
    Private Function [_consultarComandoAtualizar](ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim SQL As String
        SQL = RecebimentoNotaSaidaDALSQL._consultarSQLUpdate
        Dim Cmd As New SqlClient.SqlCommand(SQL, conexao)

        With Cmd.Parameters
            .Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
            .Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")
            .Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")
        End With

        Return Cmd
    End Function

    ''' <summary>
    ''' Builds the delete command with four key parameters and no flag parameter. The key arguments
    ''' are accepted but not used here.
    ''' </summary>
    Private Function [_consultarComandoExcluir](ByRef conexao As Common.DbConnection,
                                                ByRef CdPessoaUsuaria As Integer,
                                                ByRef CdTipoNF As Byte,
                                                ByRef NoNota As Integer,
                                                ByRef NoRecebimento As Integer) As Common.DbCommand
        Dim SQL As String
        SQL = RecebimentoNotaSaidaDALSQL._consultarSQLDelete
        Dim Cmd As New SqlClient.SqlCommand(SQL, conexao)

        ' _excluir assigns these parameters by exact name, so renaming one here requires the same
        ' change there.
        With Cmd.Parameters
            .Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
            .Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")
            .Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")
        End With

        Return Cmd
    End Function

End Class
