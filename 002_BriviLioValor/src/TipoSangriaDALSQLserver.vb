' Reads and writes records of one table on SQL Server for the ITipoSangriaDAL contract, taking SQL
' text from TipoSangriaDALSQL and binding values as typed parameters. Each operation builds a
' fresh SqlCommand on the connection held by the given BancoDeDados. It fills the parameters from
' plain arguments or from a TipoSangriaBO, then runs the command as a reader, a scalar or a
' non-query. Queries add a parameter only when its filter value is set, while insert and update
' commands declare every column up front and turn unset values into NULL. Checksum operations
' refresh and check per-record and per-table checksums, and each execution wraps a SqlException in
' ExecuteSqlException together with the command's parameters.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Holds no state of its own: everything it needs arrives with each call, so one instance can serve
''' calls on different BancoDeDados objects.
''' </summary>
Public Class TipoSangriaDALSqlServer
    Implements ITipoSangriaDAL

#Region " Metodos Públicos "

    ''' <summary>
    ''' Declared Private, like every method in this region, but reachable through the
    ''' ITipoSangriaDAL Implements clause. Returns an open data reader over the filtered rows, and
    ''' the caller owns that reader and must close it before running another command on the same
    ''' connection.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados,
                           Optional ByVal CdPessoaUsuaria As Int32 = 0,
                           Optional ByVal CdTipoSangria As Int32 = 0,
                           Optional ByVal NmTipoSangria As String = "",
                           Optional ByVal IcAtivo As Int32 = -1) As Common.DbDataReader Implements ITipoSangriaDAL._consultar
        ' The SQL text is built from the same four values that decide which parameters are added
        ' below, so a new filter needs both a placeholder there and a matching parameter here.
        Dim STipoSangriaSQLText As String = TipoSangriaDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdTipoSangria, NmTipoSangria, IcAtivo)
        ' Passing BDados.Conexao to SqlCommand means the connection must be a SqlConnection at run
        ' time.
        Dim comando As New SqlClient.SqlCommand(STipoSangriaSQLText, BDados.Conexao)
        ' Comparing an Int32 with Nothing compares it with 0, so 0 means no filter. For
        ' CdPessoaUsuaria = 0 no @CdPessoaUsuaria parameter is added, while 12 adds it with the
        ' value 12.
        If Not CdPessoaUsuaria = Nothing Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If Not CdTipoSangria = Nothing Then
            With comando
                .Parameters.Add("@CdTipoSangria", SqlDbType.Int)
                .Parameters("@CdTipoSangria").Value = CdTipoSangria
            End With
        End If
        ' Trim is called on the name, so it must not be Nothing. A name made only of spaces counts
        ' as no filter, but a name that passes is bound untrimmed: " Caixa " keeps its spaces.
        If NmTipoSangria.Trim() <> "" Then
            With comando
                .Parameters.Add("@NmTipoSangria", SqlDbType.VarChar)
                .Parameters("@NmTipoSangria").Value = NmTipoSangria
            End With
        End If
        ' -1 is the no-filter marker, and any other value, normally 0 or 1, is bound as a Bit
        ' parameter.
        If IcAtivo <> -1 Then
            With comando
                .Parameters.Add("@IcAtivo", SqlDbType.Bit)
                .Parameters("@IcAtivo").Value = IcAtivo
            End With
        End If
        Try
            ' ExecuteReader needs an open connection, and the command is not disposed here because
            ' the returned reader still depends on it.
            Return comando.ExecuteReader
        Catch exc As SqlException
            ' SQL errors are rethrown with a message merged from the command and its parameter
            ' values, and the original exception is kept as the inner one. Other exceptions go on
            ' to the caller.
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Function
    ''' <summary>
    ''' Fetches rows by the two key values, using the same rule as _consultar that 0 leaves a key's
    ''' parameter out. Both keys are ByRef but only read.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoSangria As Integer) As Common.DbDataReader Implements ITipoSangriaDAL._obter
        Dim STipoSangriaSQLText As String = TipoSangriaDALSQL._obterSQLSelect(CdPessoaUsuaria,CdTipoSangria)
        Dim comando As New SqlClient.SqlCommand(STipoSangriaSQLText, BDados.Conexao)
        If Not CdPessoaUsuaria = Nothing Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If Not CdTipoSangria = Nothing Then
            With comando
                .Parameters.Add("@CdTipoSangria", SqlDbType.Int)
                .Parameters("@CdTipoSangria").Value = CdTipoSangria
            End With
        End If
        Try
            Return comando.ExecuteReader
        Catch exc As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Function
    ''' <summary>
    ''' Inserts one record from TipoSangriaBO. It takes a command with all fourteen parameters
    ''' already declared, assigns each one, then executes the command.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoSangriaBO As TipoSangriaBO) Implements ITipoSangriaDAL._incluir
        Dim _comando As Common.DbCommand
        With BDados
            _comando = _consultarComandoIncluir(.Conexao)
        End With

        With TipoSangriaBO
            ' Code fields compared with Nothing are sent as NULL when they hold their type's
            ' default value. For an integer code, CdAgencia = 0 becomes NULL and CdAgencia = 7 is
            ' sent as 7, so a real code of 0 cannot be stored as 0 through this method.
            If Not .CdAgencia = Nothing Then
                _comando.Parameters("@Cd_Agencia").Value = .CdAgencia
            Else
                _comando.Parameters("@Cd_Agencia").Value = Convert.DBNull
            End If
            If Not .CdBanco = Nothing Then
                _comando.Parameters("@Cd_Banco").Value = .CdBanco
            Else
                _comando.Parameters("@Cd_Banco").Value = Convert.DBNull
            End If
            If Not .CdConta = Nothing Then
                _comando.Parameters("@Cd_Conta").Value = .CdConta
            Else
                _comando.Parameters("@Cd_Conta").Value = Convert.DBNull
            End If
            If Not .CdPessoaUsuaria = Nothing Then
                _comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                _comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If Not .CdTipoSangria = Nothing Then
                _comando.Parameters("@Cd_TipoSangria").Value = .CdTipoSangria
            Else
                _comando.Parameters("@Cd_TipoSangria").Value = Convert.DBNull
            End If
            ' Text fields become NULL only when they are Nothing, so an empty string is sent as an
            ' empty string.
            If Not .DsIdentificacao Is Nothing Then
                _comando.Parameters("@Ds_Identificacao").Value = .DsIdentificacao
            Else
                _comando.Parameters("@Ds_Identificacao").Value = Convert.DBNull
            End If
            ' Flag fields are tested with IsDBNull instead, so they become NULL only when they
            ' hold DBNull.Value, and False or 0 is written as it is.
            If Not IsDBNull(.IcAtivo) Then
                _comando.Parameters("@Ic_Ativo").Value = .IcAtivo
            Else
                _comando.Parameters("@Ic_Ativo").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcExigirIdentificacao) Then
                _comando.Parameters("@Ic_ExigirIdentificacao").Value = .IcExigirIdentificacao
            Else
                _comando.Parameters("@Ic_ExigirIdentificacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcPermitidoCheque) Then
                _comando.Parameters("@Ic_PermitidoCheque").Value = .IcPermitidoCheque
            Else
                _comando.Parameters("@Ic_PermitidoCheque").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcPermitidoEspecie) Then
                _comando.Parameters("@Ic_PermitidoEspecie").Value = .IcPermitidoEspecie
            Else
                _comando.Parameters("@Ic_PermitidoEspecie").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcPermitidoRecebiveis) Then
                _comando.Parameters("@Ic_PermitidoRecebiveis").Value = .IcPermitidoRecebiveis
            Else
                _comando.Parameters("@Ic_PermitidoRecebiveis").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                _comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                _comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not .NmTipoSangria Is Nothing Then
                _comando.Parameters("@Nm_TipoSangria").Value = .NmTipoSangria
            Else
                _comando.Parameters("@Nm_TipoSangria").Value = Convert.DBNull
            End If
            ' This numeric field uses the same DBNull test, so unlike the codes above, a 0 here is
            ' stored as 0.
            If Not IsDBNull(.NoDestinoValoresEmEspecie) Then
                _comando.Parameters("@No_DestinoValoresEmEspecie").Value = .NoDestinoValoresEmEspecie
            Else
                _comando.Parameters("@No_DestinoValoresEmEspecie").Value = Convert.DBNull
            End If
        End With
        Try
            ' The count of affected rows is not checked, so a statement that changes nothing still
            ' returns normally.
            _comando.ExecuteNonQuery()
        Catch exc As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Sub
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoSangriaBO As TipoSangriaBO) Implements ITipoSangriaDAL._alterar
        Dim _comando As Common.DbCommand
        With BDados
            ' The update command carries the same fourteen parameters as the insert, which is why
            ' the assignment block below matches _incluir line for line.
            _comando = _consultarComandoAtualizar(.Conexao)
        End With

        With TipoSangriaBO
            If Not .CdAgencia = Nothing Then
                _comando.Parameters("@Cd_Agencia").Value = .CdAgencia
            Else
                _comando.Parameters("@Cd_Agencia").Value = Convert.DBNull
            End If
            If Not .CdBanco = Nothing Then
                _comando.Parameters("@Cd_Banco").Value = .CdBanco
            Else
                _comando.Parameters("@Cd_Banco").Value = Convert.DBNull
            End If
            If Not .CdConta = Nothing Then
                _comando.Parameters("@Cd_Conta").Value = .CdConta
            Else
                _comando.Parameters("@Cd_Conta").Value = Convert.DBNull
            End If
            If Not .CdPessoaUsuaria = Nothing Then
                _comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                _comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If Not .CdTipoSangria = Nothing Then
                _comando.Parameters("@Cd_TipoSangria").Value = .CdTipoSangria
            Else
                _comando.Parameters("@Cd_TipoSangria").Value = Convert.DBNull
            End If
            If Not .DsIdentificacao Is Nothing Then
                _comando.Parameters("@Ds_Identificacao").Value = .DsIdentificacao
            Else
                _comando.Parameters("@Ds_Identificacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcAtivo) Then
                _comando.Parameters("@Ic_Ativo").Value = .IcAtivo
            Else
                _comando.Parameters("@Ic_Ativo").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcExigirIdentificacao) Then
                _comando.Parameters("@Ic_ExigirIdentificacao").Value = .IcExigirIdentificacao
            Else
                _comando.Parameters("@Ic_ExigirIdentificacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcPermitidoCheque) Then
                _comando.Parameters("@Ic_PermitidoCheque").Value = .IcPermitidoCheque
            Else
                _comando.Parameters("@Ic_PermitidoCheque").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcPermitidoEspecie) Then
                _comando.Parameters("@Ic_PermitidoEspecie").Value = .IcPermitidoEspecie
            Else
                _comando.Parameters("@Ic_PermitidoEspecie").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcPermitidoRecebiveis) Then
                _comando.Parameters("@Ic_PermitidoRecebiveis").Value = .IcPermitidoRecebiveis
            Else
                _comando.Parameters("@Ic_PermitidoRecebiveis").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                _comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                _comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not .NmTipoSangria Is Nothing Then
                _comando.Parameters("@Nm_TipoSangria").Value = .NmTipoSangria
            Else
                _comando.Parameters("@Nm_TipoSangria").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoDestinoValoresEmEspecie) Then
                _comando.Parameters("@No_DestinoValoresEmEspecie").Value = .NoDestinoValoresEmEspecie
            Else
                _comando.Parameters("@No_DestinoValoresEmEspecie").Value = Convert.DBNull
            End If
        End With
        Try
            _comando.ExecuteNonQuery()
        Catch exc As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Sub
    ''' <summary>
    ''' Deletes by the two key values. Unlike the queries, both values are always assigned, so a 0
    ''' key is sent as 0 instead of being left out or turned into NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoSangria As Integer) Implements ITipoSangriaDAL._excluir
        Dim _comando As Common.DbCommand
        With BDados
            ' The builder receives the keys but only declares the two parameters, and their values
            ' are set just below.
            _comando = _consultarComandoExcluir(.Conexao,CdPessoaUsuaria,CdTipoSangria)
        End With

        With _comando
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@Cd_TipoSangria").Value = CdTipoSangria
        End With
        Try
            _comando.ExecuteNonQuery()
        Catch exc As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Sub
    ''' <summary>
    ''' Reports whether a record with the given keys is found, reading the first column of the first
    ''' returned row as a string.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoSangria As Integer) As Boolean Implements ITipoSangriaDAL._existe
        Dim STipoSangriaSQLText As String = TipoSangriaDALSQL._existeSQLSelect(CdPessoaUsuaria,CdTipoSangria)
        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(STipoSangriaSQLText, BDados.Conexao)
        ' A key of 0 adds no parameter, following the same rule as _consultar and _obter.
        If Not CdPessoaUsuaria = Nothing Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If Not CdTipoSangria = Nothing Then
            With comando
                .Parameters.Add("@CdTipoSangria", SqlDbType.Int)
                .Parameters("@CdTipoSangria").Value = CdTipoSangria
            End With
        End If
        Dim retorno As String
        Try
            ' ExecuteScalar returns Nothing when no row comes back. Assigned to a String it stays
            ' Nothing, and in VB, Nothing compares equal to String.Empty, so no row gives False.
            retorno = comando.ExecuteScalar
            ' A row whose first column converts to an empty string also gives False, and any
            ' non-empty value gives True.
            If Not retorno = String.Empty Then
                Return True
            End If
            Return False
        Catch exc As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Function
    ''' <summary>
    ''' Reads a single value from the identifier query and converts it to Integer implicitly. A
    ''' query that returns no row yields Nothing, which converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITipoSangriaDAL._consultarIdentificador
        Dim STipoSangriaSQLText As String = TipoSangriaDALSQL._consultarSQLSelectIdentificador()
        Dim comando As New SqlClient.SqlCommand(STipoSangriaSQLText, BDados.Conexao)
        Try
            Return comando.ExecuteScalar
        Catch exc As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored checksum for one record, with 0 standing for a NULL checksum or for no
    ''' row found.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados,ByRef CdPessoaUsuaria As Int32,ByRef CdTipoSangria As Int32) As Integer Implements ITipoSangriaDAL._obterNoCheckSum
        Dim STipoSangriaSQLText As String = TipoSangriaDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdTipoSangria)
        Dim comando As New SqlClient.SqlCommand(STipoSangriaSQLText, BDados.Conexao)
        ' As in the other queries, a key of 0 leaves its parameter off the command.
        If Not CdPessoaUsuaria = Nothing Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If Not CdTipoSangria = Nothing Then
            With comando
                .Parameters.Add("@CdTipoSangria", SqlDbType.Int)
                .Parameters("@CdTipoSangria").Value = CdTipoSangria
            End With
        End If
        Try
            ' The query runs twice: once to test for DBNull, then again to get the value that is
            ' returned, so both runs must see the same row. No row gives Nothing, which is not
            ' DBNull, so the second run's Nothing also converts to 0.
            If IsDBNull(comando.ExecuteScalar) Then
                Return 0
            Else
                Return comando.ExecuteScalar
            End If
        Catch exc As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Function

    ''' <summary>
    ''' Recomputes the stored checksum of one record found by its keys. Only the two key parameters
    ''' are set, and a key of 0 is sent as NULL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoSangriaBO As TipoSangriaBO) Implements ITipoSangriaDAL._atualizarCheckSumDeRegistroPAF
        Dim _comando As Common.DbCommand
        With BDados
            _comando = _obterComandoCheckSumDeRegistroPAF(.Conexao)
        End With

        With TipoSangriaBO
            If Not TipoSangriaBO.CdPessoaUsuaria = Nothing Then
                _comando.Parameters("@Cd_PessoaUsuaria").Value = TipoSangriaBO.CdPessoaUsuaria
            Else
                _comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If Not TipoSangriaBO.CdTipoSangria = Nothing Then
                _comando.Parameters("@Cd_TipoSangria").Value = TipoSangriaBO.CdTipoSangria
            Else
                _comando.Parameters("@Cd_TipoSangria").Value = Convert.DBNull
            End If
        End With

        Try
            _comando.ExecuteNonQuery()
        Catch exc As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes the checksum of the whole table with a command that takes no parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ITipoSangriaDAL._atualizarCheckSumDeTabelaPAF
        Dim _comando As Common.DbCommand
        With BDados
            _comando = _obterComandoAtualizarCheckSumDeTabelaPAF(.Conexao)
        End With
        Try
            _comando.ExecuteNonQuery()
        Catch exc As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the table validation query's scalar equals 0, and False for any other
    ''' number.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ITipoSangriaDAL._validarCheckSumDeTabelaPAF
        Dim STipoSangriaSQLText As String = TipoSangriaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim _comando As New SqlClient.SqlCommand(STipoSangriaSQLText, BDados.Conexao)
        Dim _retorno As Boolean = False
        Try
            ' The Object result is converted implicitly for the comparison with 0.
            If _comando.ExecuteScalar() = 0 Then
                _retorno = True
            End If
            Return _retorno
        Catch exc As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Function

    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoSangriaBO As TipoSangriaBO) As Boolean Implements ITipoSangriaDAL._validarCheckSumDeRegistroPAF
        Dim STipoSangriaSQLText As String = TipoSangriaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim _comando As New SqlClient.SqlCommand(STipoSangriaSQLText, BDados.Conexao)
        With TipoSangriaBO
            If Not .CdPessoaUsuaria = Nothing Then
                _comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
                _comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            End If
            If Not .CdTipoSangria = Nothing Then
                _comando.Parameters.Add("@Cd_TipoSangria", SqlDbType.Int)
                _comando.Parameters("@Cd_TipoSangria").Value = .CdTipoSangria
            End If
        End With
        Try
            ' Returns True when the scalar equals 0. Otherwise execution leaves the Try without a
            ' Return, and the function yields the Boolean default, False.
            If _comando.ExecuteScalar() = 0 Then
                Return True
            End If
        Catch exc As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Function

#End Region


#Region " Metodos Privados "

    ''' <summary>
    ''' Builds the insert command with every column declared by name, type, size and source column.
    ''' _incluir assigns every value, so an added column needs a parameter here and an assignment
    ''' there. For the VarChar parameters the size of 30 limits the characters sent.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim STipoSangriaSQLText As String = TipoSangriaDALSQL._consultarSQLInsert()
        ' Here the DbConnection argument is narrowed to the SqlConnection that SqlCommand expects,
        ' so a connection of another provider would fail at run time.
        Dim comando As New SqlClient.SqlCommand(STipoSangriaSQLText, conexao)
        With comando
            .Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
            .Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
            .Parameters.Add("@Cd_Conta", SqlDbType.Int, 10, "Cd_Conta")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_TipoSangria", SqlDbType.Int, 10, "Cd_TipoSangria")
            .Parameters.Add("@Ds_Identificacao", SqlDbType.VarChar, 30, "Ds_Identificacao")
            .Parameters.Add("@Ic_Ativo", SqlDbType.Bit, 6, "Ic_Ativo")
            .Parameters.Add("@Ic_ExigirIdentificacao", SqlDbType.Bit, 6, "Ic_ExigirIdentificacao")
            .Parameters.Add("@Ic_PermitidoCheque", SqlDbType.Bit, 6, "Ic_PermitidoCheque")
            .Parameters.Add("@Ic_PermitidoEspecie", SqlDbType.Bit, 6, "Ic_PermitidoEspecie")
            .Parameters.Add("@Ic_PermitidoRecebiveis", SqlDbType.Bit, 6, "Ic_PermitidoRecebiveis")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_TipoSangria", SqlDbType.VarChar, 30, "Nm_TipoSangria")
            .Parameters.Add("@No_DestinoValoresEmEspecie", SqlDbType.Int, 10, "No_DestinoValoresEmEspecie")
        End With
        Return comando
    End Function
    ''' <summary>
    ''' Declares the same parameter list as the insert command but over the update SQL. The two
    ''' lists must stay identical because _alterar fills them with the same code as _incluir.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim STipoSangriaSQLText As String = TipoSangriaDALSQL._consultarSQLUpdate()
        Dim comando As New SqlClient.SqlCommand(STipoSangriaSQLText, conexao)
        With comando
            .Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
            .Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
            .Parameters.Add("@Cd_Conta", SqlDbType.Int, 10, "Cd_Conta")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_TipoSangria", SqlDbType.Int, 10, "Cd_TipoSangria")
            .Parameters.Add("@Ds_Identificacao", SqlDbType.VarChar, 30, "Ds_Identificacao")
            .Parameters.Add("@Ic_Ativo", SqlDbType.Bit, 6, "Ic_Ativo")
            .Parameters.Add("@Ic_ExigirIdentificacao", SqlDbType.Bit, 6, "Ic_ExigirIdentificacao")
            .Parameters.Add("@Ic_PermitidoCheque", SqlDbType.Bit, 6, "Ic_PermitidoCheque")
            .Parameters.Add("@Ic_PermitidoEspecie", SqlDbType.Bit, 6, "Ic_PermitidoEspecie")
            .Parameters.Add("@Ic_PermitidoRecebiveis", SqlDbType.Bit, 6, "Ic_PermitidoRecebiveis")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_TipoSangria", SqlDbType.VarChar, 30, "Nm_TipoSangria")
            .Parameters.Add("@No_DestinoValoresEmEspecie", SqlDbType.Int, 10, "No_DestinoValoresEmEspecie")
        End With
        Return comando
    End Function
    ''' <summary>
    ''' The key arguments are accepted but not used while building the command, since _excluir
    ''' assigns their values afterwards.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection,
                                              ByRef CdPessoaUsuaria As Integer,ByRef CdTipoSangria As Integer) As Common.DbCommand
        Dim STipoSangriaSQLText As String = TipoSangriaDALSQL._consultarSQLDelete()
        Dim comando As New SqlClient.SqlCommand(STipoSangriaSQLText, conexao)
        With comando
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_TipoSangria", SqlDbType.Int, 10, "Cd_TipoSangria")
        End With
        Return comando
    End Function
    ''' <summary>
    ''' Declares only the two key parameters for the per-record checksum update, and
    ''' _atualizarCheckSumDeRegistroPAF fills them before execution.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim STipoSangriaSQLText As String = TipoSangriaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim comando As New SqlClient.SqlCommand(STipoSangriaSQLText, conexao)
        With comando
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_TipoSangria", SqlDbType.Int, 10, "Cd_TipoSangria")
        End With
        Return comando
    End Function
    ''' <summary>
    ''' Wraps the table checksum update SQL in a command with no parameters, for
    ''' _atualizarCheckSumDeTabelaPAF to execute.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim STipoSangriaSQLText As String = TipoSangriaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim comando As New SqlClient.SqlCommand(STipoSangriaSQLText, conexao)
        Return comando
    End Function

#End Region


End Class
