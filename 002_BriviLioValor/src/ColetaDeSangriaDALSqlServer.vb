' Reads and writes ColetaDeSangria rows on SQL Server through the connection held by a
' BancoDeDados, implementing IColetaDeSangriaDAL. Each interface method gets its SQL text from a
' matching _...SQL function and builds a new SqlCommand on BDados.Conexao. It then binds
' parameters from its arguments or from a ColetaDeSangriaBO and runs the command as a reader, a
' scalar or a non-query. The private builders at the end declare the full parameter sets for
' insert, update, delete and the per-record checksum update, and callers then fill those sets by
' name. Zero integers and default dates count as absent: select filters leave them unbound, while
' write commands receive DBNull.
Imports BriviLio.Valor.Comum.Conversor.ParaString
Imports BriviLio.Valor.ColetaDeSangriaDALSQL

''' <summary>
''' Holds no fields, and every call builds its own command, so no state carries over between calls;
''' the caller's BancoDeDados supplies the connection.
''' </summary>
Public Class ColetaDeSangriaDALSqlServer
    Implements IColetaDeSangriaDAL

#Region "Implementação de IColetaDeSangriaDAL"

    ''' <summary>
    ''' Returns a live data reader over the rows matching whichever filters are non-default, and the
    ''' caller must read and close it, because neither the reader nor the command is disposed here.
    ''' The SQL text is built from the same four values, so its placeholders have to correspond to
    ''' the parameters added below.
    ''' </summary>
    Private Function IColetaDeSangriaDAL__consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoColetaDeSangria As Integer = 0, Optional ByVal NoLanCcBancaria As Integer = 0, Optional ByVal DtColetaSangria As Date = Nothing) As Common.DbDataReader Implements IColetaDeSangriaDAL._consultar
        Dim sql As String

        sql = _consultarSQLSelect(CdPessoaUsuaria, NoColetaDeSangria, NoLanCcBancaria, DtColetaSangria)
        Dim oCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)

        ' CInt(Nothing) is 0, so a zero user code means "no filter" and a real code of 0 can never
        ' be searched for; for example, 7 binds @CdPessoaUsuaria = 7, while 0 binds nothing.
        If CdPessoaUsuaria <> CInt(Nothing) Then
            With oCmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoColetaDeSangria <> CInt(Nothing) Then
            With oCmd
                .Parameters.Add("@NoColetaDeSangria", SqlDbType.Int)
                .Parameters("@NoColetaDeSangria").Value = NoColetaDeSangria
            End With
        End If

        If NoLanCcBancaria <> CInt(Nothing) Then
            With oCmd
                .Parameters.Add("@NoLanCcBancaria", SqlDbType.Int)
                .Parameters("@NoLanCcBancaria").Value = NoLanCcBancaria
            End With
        End If

        ' CDate(Nothing) is Date.MinValue, the same value an omitted optional date takes, so only
        ' an explicitly supplied date adds a parameter; SqlDbType.Date sends the date part only.
        If DtColetaSangria <> CDate(Nothing) Then
            With oCmd
                .Parameters.Add("@DtColetaSangria", SqlDbType.Date)
                .Parameters("@DtColetaSangria").Value = DtColetaSangria
            End With
        End If

        Try
            ' ExecuteReader requires BDados.Conexao to be open already, and nothing in this class
            ' opens it.
            Return oCmd.ExecuteReader
        Catch ex As SqlClient.SqlException
            ' SQL errors are wrapped in an ExecuteSqlException whose message comes from
            ' MergeSqlEParametro applied to this command and error, and the original SqlException
            ' is kept as the inner exception.
            Throw New ExecuteSqlException(MergeSqlEParametro(oCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as the query method, keyed by the two fields CdPessoaUsuaria and
    ''' NoColetaDeSangria; the ByRef arguments are only read, never assigned. With both at zero, no
    ''' parameter is bound, so the generated SQL must then not reference either placeholder.
    ''' </summary>
    Private Function IColetaDeSangriaDAL__obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoColetaDeSangria As Integer) As Common.DbDataReader Implements IColetaDeSangriaDAL._obter
        Dim sql As String

        sql = _obterSQLSelect(CdPessoaUsuaria, NoColetaDeSangria)
        Dim oCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdPessoaUsuaria <> CInt(Nothing) Then
            With oCmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoColetaDeSangria <> CInt(Nothing) Then
            With oCmd
                .Parameters.Add("@NoColetaDeSangria", SqlDbType.Int)
                .Parameters("@NoColetaDeSangria").Value = NoColetaDeSangria
            End With
        End If

        Try
            Return oCmd.ExecuteReader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(oCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Fills the seven pre-declared parameters of the insert command from the business object,
    ''' mapping each empty value to DBNull so that the column receives NULL.
    ''' </summary>
    Private Sub IColetaDeSangriaDAL__incluir(ByRef BDados As BancoDeDados, ByRef ColetaDeSangriaBO As ColetaDeSangriaBO) Implements IColetaDeSangriaDAL._incluir
        Dim oCmd As Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With ColetaDeSangriaBO
            ' Comparing an Integer with Nothing compares it with 0, so a user code of 0 is stored
            ' as NULL rather than 0.
            If .CdPessoaUsuaria <> Nothing Then
                oCmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                oCmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            ' Only a null reference becomes DBNull; an empty string is sent as an empty string.
            If Not .DsObservacao Is Nothing Then
                oCmd.Parameters("@Ds_Observacao").Value = .DsObservacao
            Else
                oCmd.Parameters("@Ds_Observacao").Value = Convert.DBNull
            End If


            ' A date equal to Date.MinValue, the default, is written as NULL.
            If .DtColetaSangria <> Nothing Then
                oCmd.Parameters("@Dt_ColetaSangria").Value = .DtColetaSangria
            Else
                oCmd.Parameters("@Dt_ColetaSangria").Value = Convert.DBNull
            End If


            ' This field is tested with IsDBNull instead of a comparison with Nothing, so it
            ' becomes NULL only when the property itself holds DBNull.
            If Not IsDBNull(.IcSincronizado) Then
                oCmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                oCmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            ' A nonzero key number is sent as-is and zero becomes NULL, so the caller must assign
            ' the number before inserting if the row needs one.
            If .NoColetaDeSangria <> Nothing Then
                oCmd.Parameters("@No_ColetaDeSangria").Value = .NoColetaDeSangria
            Else
                oCmd.Parameters("@No_ColetaDeSangria").Value = Convert.DBNull
            End If

            If .NoLanCcBancaria <> Nothing Then
                oCmd.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria
            Else
                oCmd.Parameters("@No_LanCcBancaria").Value = Convert.DBNull
            End If

            If .CdTipoSangria <> Nothing Then
                oCmd.Parameters("@Cd_TipoSangria").Value = .CdTipoSangria
            Else
                oCmd.Parameters("@Cd_TipoSangria").Value = Convert.DBNull
            End If

        End With

        Try
            ' The affected-row count is discarded, so an insert that changes no rows raises
            ' nothing here.
            oCmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(oCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Binds the same seven parameters under the same NULL rules as the insert path, against the
    ''' update command. Keep both blocks and both builders in step when a column changes, because
    ''' Parameters(name) throws on a name that the command does not declare.
    ''' </summary>
    Private Sub IColetaDeSangriaDAL__alterar(ByRef BDados As BancoDeDados, ByRef ColetaDeSangriaBO As ColetaDeSangriaBO) Implements IColetaDeSangriaDAL._alterar
        Dim oCmd As Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With ColetaDeSangriaBO
            If .CdPessoaUsuaria <> Nothing Then
                oCmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                oCmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If Not .DsObservacao Is Nothing Then
                oCmd.Parameters("@Ds_Observacao").Value = .DsObservacao
            Else
                oCmd.Parameters("@Ds_Observacao").Value = Convert.DBNull
            End If


            If .DtColetaSangria <> Nothing Then
                oCmd.Parameters("@Dt_ColetaSangria").Value = .DtColetaSangria
            Else
                oCmd.Parameters("@Dt_ColetaSangria").Value = Convert.DBNull
            End If


            If Not IsDBNull(.IcSincronizado) Then
                oCmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                oCmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If .NoColetaDeSangria <> Nothing Then
                oCmd.Parameters("@No_ColetaDeSangria").Value = .NoColetaDeSangria
            Else
                oCmd.Parameters("@No_ColetaDeSangria").Value = Convert.DBNull
            End If

            If .NoLanCcBancaria <> Nothing Then
                oCmd.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria
            Else
                oCmd.Parameters("@No_LanCcBancaria").Value = Convert.DBNull
            End If

            If .CdTipoSangria <> Nothing Then
                oCmd.Parameters("@Cd_TipoSangria").Value = .CdTipoSangria
            Else
                oCmd.Parameters("@Cd_TipoSangria").Value = Convert.DBNull
            End If

        End With

        Try
            oCmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(oCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' The two key values are passed to the builder, which ignores them, and are then bound here
    ''' directly; unlike insert and update, a zero key is sent as 0, not NULL.
    ''' </summary>
    Private Sub IColetaDeSangriaDAL__excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoColetaDeSangria As Integer) Implements IColetaDeSangriaDAL._excluir
        Dim oCmd As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, NoColetaDeSangria)

        oCmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        oCmd.Parameters("@No_ColetaDeSangria").Value = NoColetaDeSangria
        Try
            oCmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(oCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Returns True when the scalar result, read as a string, is non-empty. With no matching row,
    ''' ExecuteScalar gives Nothing, which VB string comparison treats as equal to String.Empty, so
    ''' the result is False; a numeric value such as 1 becomes "1" and yields True.
    ''' </summary>
    Private Function IColetaDeSangriaDAL__existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoColetaDeSangria As Integer) As Boolean Implements IColetaDeSangriaDAL._existe
        Dim sql As String
        sql = _existeSQLSelect(CdPessoaUsuaria, NoColetaDeSangria)
        Dim oCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)
        ' Same zero-means-absent rule as the selects, written here as a comparison with Nothing.
        If CdPessoaUsuaria <> Nothing Then
            With oCmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoColetaDeSangria <> Nothing Then
            With oCmd
                .Parameters.Add("@NoColetaDeSangria", SqlDbType.Int)
                .Parameters("@NoColetaDeSangria").Value = NoColetaDeSangria
            End With
        End If

        Dim Reg As String
        Try
            Reg = CType(oCmd.ExecuteScalar, String)
            If Reg <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(oCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Runs a parameterless scalar query and converts the result to Integer; when no row comes
    ''' back, CType(Nothing, Integer) gives 0.
    ''' </summary>
    Private Function IColetaDeSangriaDAL__consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IColetaDeSangriaDAL._consultarIdentificador
        Dim sql As String

        sql = _consultarSQLSelectIdentificador()
        Dim oCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)
        Try
            Return CType(oCmd.ExecuteScalar, Integer)
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(oCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Binds the key filters with the usual zero-means-absent rule and returns the stored checksum
    ''' as an Integer.
    ''' </summary>
    Private Function IColetaDeSangriaDAL__obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoColetaDeSangria As Integer) As Integer Implements IColetaDeSangriaDAL._obterNoCheckSum
        Dim sql As String = _obterNoCheckSumSQLSelect(CdPessoaUsuaria, NoColetaDeSangria)
        Dim oCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdPessoaUsuaria <> CInt(Nothing) Then
            With oCmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoColetaDeSangria <> CInt(Nothing) Then
            With oCmd
                .Parameters.Add("@NoColetaDeSangria", SqlDbType.Int)
                .Parameters("@NoColetaDeSangria").Value = NoColetaDeSangria
            End With
        End If

        Try
            ' The scalar query runs twice: once to test for DBNull, which returns Nothing (0 for
            ' an Integer), and again to produce the value. A result with no rows is Nothing rather
            ' than DBNull and also ends as 0, so callers cannot tell a NULL checksum from a
            ' missing record.
            If IsDBNull(oCmd.ExecuteScalar) Then
                Return Nothing
            End If
            Return CType(oCmd.ExecuteScalar, Integer)
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(oCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Unlike the validation method below, zero keys are bound as DBNull rather than left out,
    ''' because the builder has already declared both parameters.
    ''' </summary>
    Private Sub IColetaDeSangriaDAL__atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ColetaDeSangriaBO As ColetaDeSangriaBO) Implements IColetaDeSangriaDAL._atualizarCheckSumDeRegistroPAF
        Dim oCmd As Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With ColetaDeSangriaBO

            If .CdPessoaUsuaria <> Nothing Then
                oCmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                oCmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .NoColetaDeSangria <> Nothing Then
                oCmd.Parameters("@No_ColetaDeSangria").Value = .NoColetaDeSangria
            Else
                oCmd.Parameters("@No_ColetaDeSangria").Value = Convert.DBNull
            End If

        End With

        Try
            oCmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(oCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Table-wide checksum refresh: the command carries no parameters, and its row count is
    ''' ignored.
    ''' </summary>
    Private Sub IColetaDeSangriaDAL__atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IColetaDeSangriaDAL._atualizarCheckSumDeTabelaPAF
        Dim oCmd As Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            oCmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(oCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Returns True exactly when the scalar equals 0.
    ''' </summary>
    Private Function IColetaDeSangriaDAL__validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IColetaDeSangriaDAL._validarCheckSumDeTabelaPAF
        Dim sql As String = _selectValidarCheckSumDeTabelaPAFSQL()
        Dim oCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)
        Dim Diferente As Boolean = False
        Try
            ' The Object scalar is compared with 0 through late binding, so any other number
            ' leaves Diferente at its initial False.
            If (oCmd.ExecuteScalar = 0) Then
                Diferente = True
            End If
            Return Diferente
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(oCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Function IColetaDeSangriaDAL__validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ColetaDeSangriaBO As ColetaDeSangriaBO) As Boolean Implements IColetaDeSangriaDAL._validarCheckSumDeRegistroPAF
        Dim sql As String = _selectValidarCheckSumDeRegistroPAFSQL()
        Dim oCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)
        Dim Diferente As Boolean

        With ColetaDeSangriaBO
            If .CdPessoaUsuaria <> Nothing Then
                oCmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int).Value = .CdPessoaUsuaria
            End If

            If .NoColetaDeSangria <> Nothing Then
                oCmd.Parameters.Add("@No_ColetaDeSangria", SqlDbType.Int).Value = .NoColetaDeSangria
            End If

        End With

        Try
            ' Diferente starts at its default False and turns True only when the scalar equals 0;
            ' for example, a result of 0 returns True and a result of 1 returns False.
            If (oCmd.ExecuteScalar = 0) Then
                Diferente = True
            End If
            Return Diferente
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(oCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String = _consultarSQLInsert()
        Dim oCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, conexao)

        oCmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        oCmd.Parameters.Add("@Ds_Observacao", SqlDbType.VarChar, 100, "Ds_Observacao")
        oCmd.Parameters.Add("@Dt_ColetaSangria", SqlDbType.DateTime, 10, "Dt_ColetaSangria")
        oCmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        oCmd.Parameters.Add("@No_ColetaDeSangria", SqlDbType.Int, 10, "No_ColetaDeSangria")
        oCmd.Parameters.Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")
        oCmd.Parameters.Add("@Cd_TipoSangria", SqlDbType.Int, 10, "Cd_TipoSangria")

        Return oCmd
    End Function
    ''' <summary>
    ''' Mirror of the insert builder for the update statement; the two lists must stay identical
    ''' because the same name-based code fills both.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String = _consultarSQLUpdate()
        Dim oCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, conexao)

        oCmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        oCmd.Parameters.Add("@Ds_Observacao", SqlDbType.VarChar, 100, "Ds_Observacao")
        oCmd.Parameters.Add("@Dt_ColetaSangria", SqlDbType.DateTime, 10, "Dt_ColetaSangria")
        oCmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        oCmd.Parameters.Add("@No_ColetaDeSangria", SqlDbType.Int, 10, "No_ColetaDeSangria")
        oCmd.Parameters.Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")
        oCmd.Parameters.Add("@Cd_TipoSangria", SqlDbType.Int, 10, "Cd_TipoSangria")

        Return oCmd
    End Function
    ''' <summary>
    ''' The key arguments are accepted but not read; only the two key parameters are declared, and
    ''' the caller sets their values.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef NoColetaDeSangria As Integer) As Common.DbCommand
        Dim sql As String = _consultarSQLDelete()
        Dim oCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, conexao)

        oCmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        oCmd.Parameters.Add("@No_ColetaDeSangria", SqlDbType.Int, 10, "No_ColetaDeSangria")

        Return oCmd
    End Function
    ''' <summary>
    ''' Declares the two key parameters for the per-record checksum update; the caller assigns their
    ''' values, using DBNull for zero keys.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String = _selectUpDateCheckSumDeRegistroPAFSQL()
        Dim oCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, conexao)

        oCmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        oCmd.Parameters.Add("@No_ColetaDeSangria", SqlDbType.Int, 10, "No_ColetaDeSangria")

        Return oCmd
    End Function
    ''' <summary>
    ''' Returns a bare command on the given connection, since the table-level checksum update binds
    ''' no values.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String = _selectUpDateCheckSumDeTabelaPAFSQL()
        Return New SqlClient.SqlCommand(sql, conexao)
    End Function

End Class
