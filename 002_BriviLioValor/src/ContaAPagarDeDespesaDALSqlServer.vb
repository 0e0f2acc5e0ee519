' Reads and writes SQL Server rows that link an accounts-payable number and an expense number to a
' user person code. Each interface method takes SQL text from ContaAPagarDeDespesaDALSQL, builds a
' SqlCommand on the connection held by BancoDeDados, binds the key values and runs it. The private
' command builders near the end pre-declare the parameter sets that insert, update, delete and the
' row-checksum update fill in. Every SqlException is rethrown as ExecuteSqlException, with
' ParaString.MergeSqlEParametro folding the command's parameters into the message. Besides plain
' CRUD, the class refreshes and validates PAF checksums for a single row and for the whole table.
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Convert

Imports BriviLio.Valor.Comum.Conversor
Imports BriviLio.Valor.Comum


''' <summary>
''' Data access for the three-key record: CdPessoaUsuaria, NoContasAPagar and NoDespesa. It is
''' reached only through IContaAPagarDeDespesaDAL, because every member is private.
''' </summary>
Public Class ContaAPagarDeDespesaDALSqlServer
    Implements IContaAPagarDeDespesaDAL

    ''' <summary>
    ''' Returns a live SqlDataReader over the rows that match the given keys. Each key left at 0 is
    ''' treated as absent. The reader stays open on the shared connection, so the caller must close
    ''' it before running another command there.
    ''' </summary>
    Private Function IContaAPagarDeDespesaDAL_consultar(ByRef BDados As BancoDeDados, _
                                                      Optional ByVal CdPessoaUsuaria As Int32 = 0, _
                                                      Optional ByVal NoContasAPagar As Int32 = 0, _
                                                      Optional ByVal NoDespesa As Int32 = 0) As DbDataReader Implements IContaAPagarDeDespesaDAL._consultar

        ' The SQL builder receives the same three values that decide which parameters are bound
        ' below. The query text and the bound parameters must therefore agree on which keys are
        ' present.
        Dim queryString As String = ContaAPagarDeDespesaDALSQL._consultarSQLSelect(CdPessoaUsuaria, NoContasAPagar, NoDespesa)

        Dim comando As New SqlCommand(queryString, BDados.Conexao)

        ' A zero key binds no parameter. For example, CdPessoaUsuaria = 7 with NoContasAPagar = 0
        ' and NoDespesa = 0 binds only @CdPessoaUsuaria.
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoContasAPagar <> 0 Then
            With comando
                .Parameters.Add("@NoContasAPagar", SqlDbType.Int)
                .Parameters("@NoContasAPagar").Value = NoContasAPagar
            End With
        End If

        If NoDespesa <> 0 Then
            With comando
                .Parameters.Add("@NoDespesa", SqlDbType.Int)
                .Parameters("@NoDespesa").Value = NoDespesa
            End With
        End If

        ' ExecuteReader runs inside the Try so that SQL errors reach the wrapping below with the
        ' command and its parameter values.
        Try
            Dim datareader As SqlDataReader = comando.ExecuteReader()

            Return datareader
        Catch exc1 As SqlException
            ' The wrapped exception keeps the original SqlException as its inner exception, and
            ' its message is built from the command and the error.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, exc1), exc1)
        Catch exc2 As Exception
            Throw exc2
        End Try
    End Function

    ''' <summary>
    ''' Same zero-means-absent key binding as _consultar, but the SQL comes from _obterSQLSelect. It
    ''' also returns an open reader that the caller must close.
    ''' </summary>
    Private Function IContaAPagarDeDespesaDAL_obter(ByRef BDados As BancoDeDados,
                                                  ByRef CdPessoaUsuaria As Int32, _
                                                  ByRef NoContasAPagar As Int32, _
                                                  ByRef NoDespesa As Int32) As DbDataReader Implements IContaAPagarDeDespesaDAL._obter

        ' The key values go to the SQL builder first, so the text is fixed before parameters are
        ' added to match it.
        Dim queryString As String = ContaAPagarDeDespesaDALSQL._obterSQLSelect(CdPessoaUsuaria, NoContasAPagar, NoDespesa)

        Dim comando As New SqlCommand(queryString, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoContasAPagar <> 0 Then
            With comando
                .Parameters.Add("@NoContasAPagar", SqlDbType.Int)
                .Parameters("@NoContasAPagar").Value = NoContasAPagar
            End With
        End If

        If NoDespesa <> 0 Then
            With comando
                .Parameters.Add("@NoDespesa", SqlDbType.Int)
                .Parameters("@NoDespesa").Value = NoDespesa
            End With
        End If

        Try
            Dim datareader As SqlDataReader = comando.ExecuteReader()

            Return datareader
        Catch exc1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, exc1), exc1)
        Catch exc2 As Exception
            Throw exc2
        End Try
    End Function

    ''' <summary>
    ''' Inserts one row from the BO's four properties into the parameter set prepared by
    ''' _consultarComandoIncluir.
    ''' </summary>
    Private Sub IContaAPagarDeDespesaDAL_Incluir(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef ContaAPagarDeDespesaBO As BriviLio.Valor.ContaAPagarDeDespesaBO) Implements IContaAPagarDeDespesaDAL._incluir

        ' The command arrives with all four parameters declared, so they can be set here by name.
        ' The names use underscores, unlike the filter parameters of the read methods.
        Dim comando As DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With ContaAPagarDeDespesaBO
            ' A value equal to Nothing is sent as DBNull rather than as the value. For a numeric
            ' property Nothing is 0, so CdPessoaUsuaria = 0 is stored as NULL.
            If .CdPessoaUsuaria <> Nothing Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If

            ' IcSincronizado is tested with IsDBNull instead of Nothing. A False value is
            ' therefore sent as a bit 0, and only a DBNull value becomes NULL.
            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If

            If .NoContasAPagar <> Nothing Then
                comando.Parameters("@No_ContasAPagar").Value = .NoContasAPagar
            Else
                comando.Parameters("@No_ContasAPagar").Value = System.Convert.DBNull
            End If

            If .NoDespesa <> Nothing Then
                comando.Parameters("@No_Despesa").Value = .NoDespesa
            Else
                comando.Parameters("@No_Despesa").Value = System.Convert.DBNull
            End If
        End With

        ' The affected-row count is read but not checked. An insert that hits no row does not
        ' raise an error here.
        Try
            Dim linhasAfetadas As Int32 = comando.ExecuteNonQuery()
        Catch exc1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, exc1), exc1)
        Catch exc2 As Exception
            Throw exc2
        End Try
    End Sub

    ''' <summary>
    ''' Updates a row from the BO using the same mapping as _Incluir: a key equal to Nothing becomes
    ''' DBNull, and only a DBNull IcSincronizado becomes NULL.
    ''' </summary>
    Private Sub IContaAPagarDeDespesaDAL_Alterar(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef ContaAPagarDeDespesaBO As BriviLio.Valor.ContaAPagarDeDespesaBO) Implements IContaAPagarDeDespesaDAL._alterar

        ' The update command declares the same four parameters as the insert command. The two
        ' mapping blocks therefore fill identical parameter names.
        Dim comando As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With ContaAPagarDeDespesaBO
            If .CdPessoaUsuaria <> Nothing Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If

            If .NoContasAPagar <> Nothing Then
                comando.Parameters("@No_ContasAPagar").Value = .NoContasAPagar
            Else
                comando.Parameters("@No_ContasAPagar").Value = System.Convert.DBNull
            End If

            If .NoDespesa <> Nothing Then
                comando.Parameters("@No_Despesa").Value = .NoDespesa
            Else
                comando.Parameters("@No_Despesa").Value = System.Convert.DBNull
            End If
        End With

        Try
            Dim linhasAfetadas As Int32 = comando.ExecuteNonQuery()
        Catch exc1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, exc1), exc1)
        Catch exc2 As Exception
            Throw exc2
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by the three keys. Unlike insert and update, zero keys are bound as the integer 0,
    ''' not as DBNull.
    ''' </summary>
    Private Sub IContaAPagarDeDespesaDAL_Excluir(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, _
                                               ByRef CdPessoaUsuaria As Int32, _
                                               ByRef NoContasAPagar As Int32, _
                                               ByRef NoDespesa As Int32) Implements IContaAPagarDeDespesaDAL._excluir

        ' _consultarComandoExcluir accepts the key values but does not use them. The values are
        ' assigned on the next lines.
        Dim comando As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, NoContasAPagar, NoDespesa)
        ' The parameter names here must match those declared in _consultarComandoExcluir, or the
        ' lookup by name fails.
        comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        comando.Parameters("@No_ContasAPagar").Value = NoContasAPagar
        comando.Parameters("@No_Despesa").Value = NoDespesa

        Try
            Dim linhasAfetadas As Int32 = comando.ExecuteNonQuery()
        Catch exc1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, exc1), exc1)
        Catch exc2 As Exception
            Throw exc2
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether a row matching the given keys exists, using the same optional-parameter
    ''' binding as the read methods.
    ''' </summary>
    Private Function IContaAPagarDeDespesaDAL_existe(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, _
                                                   ByRef CdPessoaUsuaria As Int32, _
                                                   ByRef NoContasAPagar As Int32, _
                                                   ByRef NoDespesa As Int32) As Boolean Implements IContaAPagarDeDespesaDAL._existe
        Dim queryString As String = ContaAPagarDeDespesaDALSQL._existeSQLSelect(CdPessoaUsuaria, _
                                                                  NoContasAPagar, _
                                                                  NoDespesa)

        Dim comando As New SqlCommand(queryString, BDados.Conexao)

        ' As in _consultar, a key of 0 adds no parameter, and the SQL from _existeSQLSelect was
        ' built from the same values.
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoContasAPagar <> 0 Then
            With comando
                .Parameters.Add("@NoContasAPagar", SqlDbType.Int)
                .Parameters("@NoContasAPagar").Value = NoContasAPagar
            End With
        End If

        If NoDespesa <> 0 Then
            With comando
                .Parameters.Add("@NoDespesa", SqlDbType.Int)
                .Parameters("@NoDespesa").Value = NoDespesa
            End With
        End If

        Try
            ' When no row is returned, ExecuteScalar yields Nothing. VB compares Nothing as equal
            ' to String.Empty, so the method returns False; any non-empty first-column text
            ' returns True.
            Dim resultado As String = CType(comando.ExecuteScalar, String)

            If resultado <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch exc1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, exc1), exc1)
        Catch exc2 As Exception
            Throw exc2
        End Try
    End Function

    ''' <summary>
    ''' Runs a parameterless scalar query from _consultarSQLSelectIdentificador and returns its
    ''' first column as an Int32.
    ''' </summary>
    Private Function IContaAPagarDeDespesaDAL_ConsultarIdentificador(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados) As Int32 Implements IContaAPagarDeDespesaDAL._consultarIdentificador
        Dim queryString As String = ContaAPagarDeDespesaDALSQL._consultarSQLSelectIdentificador()

        Dim comando As New SqlCommand(queryString, BDados.Conexao)

        Try
            ' The scalar is converted with CType, so a non-numeric result raises an exception that
            ' falls into the general Catch.
            Dim resultado As Int32 = CType(comando.ExecuteScalar, Int32)

            Return resultado

        Catch exc1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, exc1), exc1)
        Catch exc2 As Exception
            Throw exc2
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored checksum number for the row selected by the keys, using the same
    ''' zero-means-absent parameter binding.
    ''' </summary>
    Private Function IContaAPagarDeDespesaDAL_ObterNoCheckSum(ByRef BDados As BancoDeDados, _
                                                       ByRef CdPessoaUsuaria As Int32, _
                                                       ByRef NoContasAPagar As Int32, _
                                                       ByRef NoDespesa As Int32) As Int32 Implements IContaAPagarDeDespesaDAL._obterNoCheckSum

        Dim queryString As String = ContaAPagarDeDespesaDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NoContasAPagar, NoDespesa)

        Dim comando As New SqlCommand(queryString, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoContasAPagar <> 0 Then
            With comando
                .Parameters.Add("@NoContasAPagar", SqlDbType.Int)
                .Parameters("@NoContasAPagar").Value = NoContasAPagar
            End With
        End If

        If NoDespesa <> 0 Then
            With comando
                .Parameters.Add("@NoDespesa", SqlDbType.Int)
                .Parameters("@NoDespesa").Value = NoDespesa
            End With
        End If

        Try
            ' A DBNull result returns 0. Otherwise the query runs a second time, and that result
            ' is converted to Int32 and returned.
            If IsDBNull(comando.ExecuteScalar) Then
                Return 0
            Else
                Dim resultado As Int32 = CType(comando.ExecuteScalar, Int32)

                Return resultado
            End If

        Catch exc1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, exc1), exc1)
        Catch exc2 As Exception
            Throw exc2
        End Try
    End Function

    ''' <summary>
    ''' Refreshes the checksum of a single row. The row is identified by the BO's three keys, bound
    ''' into the command from _obterComandoCheckSumDeRegistroPAF.
    ''' </summary>
    Private Sub IContaAPagarDeDespesaDAL_AtualizarCheckSumDeRegistroPAF(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef ContaAPagarDeDespesaBO As BriviLio.Valor.ContaAPagarDeDespesaBO) Implements IContaAPagarDeDespesaDAL._atualizarCheckSumDeRegistroPAF
        Dim comando As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With ContaAPagarDeDespesaBO
            ' As in _Incluir, a key equal to Nothing is sent as DBNull. IcSincronizado is not part
            ' of this command.
            If .CdPessoaUsuaria <> Nothing Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If

            If .NoContasAPagar <> Nothing Then
                comando.Parameters("@No_ContasAPagar").Value = .NoContasAPagar
            Else
                comando.Parameters("@No_ContasAPagar").Value = System.Convert.DBNull
            End If

            If .NoDespesa <> Nothing Then
                comando.Parameters("@No_Despesa").Value = .NoDespesa
            Else
                comando.Parameters("@No_Despesa").Value = System.Convert.DBNull
            End If
        End With

        Try
            Dim linhasAfetadas As Int32 = comando.ExecuteNonQuery()
        Catch exc1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, exc1), exc1)
        Catch exc2 As Exception
            Throw exc2
        End Try

    End Sub

    ''' <summary>
    ''' Runs the table-level checksum update, which takes no parameters.
    ''' </summary>
    Private Sub IContaAPagarDeDespesaDAL_AtualizarCheckSumDeTabelaPAF(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados) Implements IContaAPagarDeDespesaDAL._atualizarCheckSumDeTabelaPAF
        Dim comando As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            Dim linhasAfetadas As Int32 = comando.ExecuteNonQuery()
        Catch exc1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, exc1), exc1)
        Catch exc2 As Exception
            Throw exc2
        End Try
    End Sub

    ''' <summary>
    ''' Validates the table-level checksum. It returns True only when the scalar from
    ''' _selectValidarCheckSumDeTabelaPAFSQL equals 0.
    ''' </summary>
    Private Function IContaAPagarDeDespesaDAL_ValidarCheckSumDeTabelaPAF(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados) As Boolean Implements IContaAPagarDeDespesaDAL._validarCheckSumDeTabelaPAF

        Dim queryString As String = ContaAPagarDeDespesaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        Dim comando As New SqlCommand(queryString, BDados.Conexao)

        Dim resultado As Boolean = False

        Try
            ' The Object returned by ExecuteScalar is compared to 0 directly. A result of 0 sets
            ' True, and any other value leaves the False default.
            If comando.ExecuteScalar = 0 Then
                resultado = True
            End If
            Return resultado
        Catch exc1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, exc1), exc1)
        Catch exc2 As Exception
            Throw exc2
        End Try

    End Function

    ''' <summary>
    ''' Validates one row's checksum by its three keys. It returns True when the scalar equals 0 and
    ''' False otherwise.
    ''' </summary>
    Private Function IContaAPagarDeDespesaDAL_ValidarCheckSumDeRegistroPAF(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef ContaAPagarDeDespesaBO As BriviLio.Valor.ContaAPagarDeDespesaBO) As Boolean Implements IContaAPagarDeDespesaDAL._validarCheckSumDeRegistroPAF

        Dim queryString As String = ContaAPagarDeDespesaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        Dim comando As New SqlCommand(queryString, BDados.Conexao)

        ' These parameters are declared here rather than in a private builder, with the same
        ' underscore names used by the row-checksum update.
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@No_ContasAPagar", SqlDbType.Int, 10, "No_ContasAPagar")
        comando.Parameters.Add("@No_Despesa", SqlDbType.Int, 10, "No_Despesa")

        With ContaAPagarDeDespesaBO
            If .CdPessoaUsuaria <> Nothing Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If

            If .NoContasAPagar <> Nothing Then
                comando.Parameters("@No_ContasAPagar").Value = .NoContasAPagar
            Else
                comando.Parameters("@No_ContasAPagar").Value = System.Convert.DBNull
            End If

            If .NoDespesa <> Nothing Then
                comando.Parameters("@No_Despesa").Value = .NoDespesa
            Else
                comando.Parameters("@No_Despesa").Value = System.Convert.DBNull
            End If
        End With


        ' An unassigned Boolean starts as False, so any non-zero scalar leaves the result False.
        Dim resultado As Boolean

        Try
            ' A scalar of 0 is the only value that sets True, matching the table-level validation.
            If comando.ExecuteScalar = 0 Then
                resultado = True
            End If
            Return resultado
        Catch exc1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, exc1), exc1)
        Catch exc2 As Exception
            Throw exc2
        End Try

    End Function

#Region "Funções Privadas de Comando"

    ''' <summary>
    ''' Builds the insert command and declares its four parameters without values. _Incluir then
    ''' assigns the values by name.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim queryString As String = ContaAPagarDeDespesaDALSQL._consultarSQLInsert()

        Dim comando As New SqlCommand(queryString, conexao)

        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ' IcSincronizado is the only Bit parameter. The other three are Int keys.
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@No_ContasAPagar", SqlDbType.Int, 10, "No_ContasAPagar")
        comando.Parameters.Add("@No_Despesa", SqlDbType.Int, 10, "No_Despesa")

        Return comando
    End Function

    ''' <summary>
    ''' Builds the update command with the same four parameters as the insert command, in the same
    ''' order.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim queryString As String = ContaAPagarDeDespesaDALSQL._consultarSQLUpdate()

        Dim comando As New SqlCommand(queryString, conexao)

        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@No_ContasAPagar", SqlDbType.Int, 10, "No_ContasAPagar")
        comando.Parameters.Add("@No_Despesa", SqlDbType.Int, 10, "No_Despesa")

        Return comando
    End Function

    ''' <summary>
    ''' Builds the delete command with the three key parameters only. The key arguments are not read
    ''' here.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, _
                                            ByRef CdPessoaUsuaria As Int32, _
                                            ByRef NoContasAPagar As Int32, _
                                            ByRef NoDespesa As Int32) As DbCommand
        Dim querystring As String = ContaAPagarDeDespesaDALSQL._consultarSQLDelete()

        Dim comando As New SqlCommand(querystring, conexao)

        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@No_ContasAPagar", SqlDbType.Int, 10, "No_ContasAPagar")
        comando.Parameters.Add("@No_Despesa", SqlDbType.Int, 10, "No_Despesa")

        Return comando
    End Function

    ''' <summary>
    ''' Builds the single-row checksum update command, declaring only the three key parameters that
    ''' _AtualizarCheckSumDeRegistroPAF fills.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim queryString As String = ContaAPagarDeDespesaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        Dim comando As New SqlCommand(queryString, conexao)

        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@No_ContasAPagar", SqlDbType.Int, 10, "No_ContasAPagar")
        comando.Parameters.Add("@No_Despesa", SqlDbType.Int, 10, "No_Despesa")

        Return comando
    End Function

    ''' <summary>
    ''' Builds the table-wide checksum update command. Its SQL needs no parameters, so none are
    ''' declared.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim queryString As String = ContaAPagarDeDespesaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        Dim comando As New SqlCommand(queryString, conexao)

        Return comando
    End Function

#End Region

End Class
