' Reads and writes cheque redemption records on SQL Server through a connection that the caller
' supplies inside a BancoDeDados; this code never opens or closes it, so it must already be open.
' Each method gets its SQL text from ResgateDeChequeDALSQL, builds a SqlCommand on that
' connection, adds the parameters, and runs it. The code treats a value equal to Nothing (0, the
' minimum date, or an empty name) as "not supplied". On queries, that parameter is left off. On
' writes, it is sent as DBNull. Every SqlException is rethrown as an ExecuteSqlException that
' carries the command details.
Imports System.Transactions
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Data.SqlDbType

Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Fulfils IResgateDeChequeDAL by privately implementing its members, so callers reach these
''' methods only through the interface.
''' </summary>
Public Class ResgateDeChequeDALSqlServer 
    Implements IResgateDeChequeDAL

#Region "Métodos da interface IResgateDeChequeDAL"
#Region "Métodos de Instância (não Estáticos)"
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdResgateDeCheque As Integer = 0, Optional ByVal DtResgateCheque As Date = Nothing, Optional ByVal VlRecebimento As Decimal = 0, Optional ByVal NmPessoa As String = "") As System.Data.Common.DbDataReader Implements IResgateDeChequeDAL._consultar
        ' The SQL builder receives the same arguments as the checks below, so the parameters added
        ' here have to match the placeholders it emits.
        Dim sql As String = ResgateDeChequeDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdResgateDeCheque, DtResgateCheque, VlRecebimento, NmPessoa)
        ' DirectCast needs Conexao to really be a SqlConnection; any other DbConnection throws
        ' InvalidCastException here.
        Dim cmd As New SqlClient.SqlCommand(sql, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))
        If (CdPessoaUsuaria <> Nothing) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If (CdResgateDeCheque <> Nothing) Then
            With cmd
                .Parameters.Add("@CdResgateDeCheque", System.Data.SqlDbType.Int)
                .Parameters("@CdResgateDeCheque").Value = CdResgateDeCheque
            End With
        End If

        ' A Date compared with Nothing is compared with Date.MinValue (01/01/0001), so only a real
        ' date adds @DtResgateCheque.
        If (DtResgateCheque <> Nothing) Then
            With cmd
                .Parameters.Add("@DtResgateCheque", System.Data.SqlDbType.Date)
                .Parameters("@DtResgateCheque").Value = DtResgateCheque
            End With
        End If

        If (VlRecebimento <> Nothing) Then
            With cmd
                .Parameters.Add("@VlRecebimento", System.Data.SqlDbType.Decimal)
                .Parameters("@VlRecebimento").Value = VlRecebimento
            End With
        End If

        If (NmPessoa <> String.Empty) Then
            With cmd
                .Parameters.Add("@NmPessoa", System.Data.SqlDbType.VarChar)
                .Parameters("@NmPessoa").Value = NmPessoa
            End With
        End If

        ' Consulta
        Try
            ' The reader is returned without being consumed or closed. Errors raised while the
            ' caller reads rows are not wrapped by this Try.
            Return cmd.ExecuteReader()
        Catch ex As SqlClient.SqlException
            ' The SqlException stays as the inner exception, and MergeSqlEParametro builds the
            ' message from the command and the error.
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Fetches one record by the pair (CdPessoaUsuaria, CdResgateDeCheque) and returns an open
    ''' reader for the caller to close. The arguments are ByRef but are only read. A key of 0 is
    ''' left off, just as in _consultar.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdResgateDeCheque As Integer) As System.Data.Common.DbDataReader Implements IResgateDeChequeDAL._obter
        Dim sql As String = ResgateDeChequeDALSQL._obterSQLSelect(CdPessoaUsuaria, CdResgateDeCheque)

        Dim cmd As New SqlClient.SqlCommand(sql, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))
        If (CdPessoaUsuaria <> Nothing) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If (CdResgateDeCheque <> Nothing) Then
            With cmd
                .Parameters.Add("@CdResgateDeCheque", System.Data.SqlDbType.Int)
                .Parameters("@CdResgateDeCheque").Value = CdResgateDeCheque
            End With
        End If

        ' Consulta
        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Inserts one record. It takes a command from _consultarComandoIncluir with all seven
    ''' parameters declared, then fills each one from the BO. Every parameter gets a value, so SQL
    ''' Server never sees a declared parameter left unset.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ResgateDeChequeBO As ResgateDeChequeBO) Implements IResgateDeChequeDAL._incluir
        Dim comando As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With ResgateDeChequeBO
            ' Each property equal to Nothing becomes DBNull. For example, CdCliente=0 stores NULL
            ' in the column, while CdCliente=12 stores 12.
            If (.CdCliente <> Nothing) Then
                comando.Parameters("@Cd_Cliente").Value = .CdCliente
            Else
                comando.Parameters("@Cd_Cliente").Value = Convert.DBNull
            End If
            If (.CdContaAReceber <> Nothing) Then
                comando.Parameters("@Cd_ContaAReceber").Value = .CdContaAReceber
            Else
                comando.Parameters("@Cd_ContaAReceber").Value = Convert.DBNull
            End If
            If (.CdPessoaUsuaria <> Nothing) Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If (.CdResgateDeCheque <> Nothing) Then
                comando.Parameters("@Cd_ResgateDeCheque").Value = .CdResgateDeCheque
            Else
                comando.Parameters("@Cd_ResgateDeCheque").Value = Convert.DBNull
            End If
            ' Date.MinValue is sent as DBNull, so a BO whose date was never set writes NULL
            ' instead of 01/01/0001.
            If (.DtResgateCheque <> Nothing) Then
                comando.Parameters("@Dt_ResgateCheque").Value = .DtResgateCheque
            Else
                comando.Parameters("@Dt_ResgateCheque").Value = Convert.DBNull
            End If
            If (.NoRecebimento <> Nothing) Then
                comando.Parameters("@No_Recebimento").Value = .NoRecebimento
            Else
                comando.Parameters("@No_Recebimento").Value = Convert.DBNull
            End If
            If (.IcSincronizado <> Nothing) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
        End With

        Try
            ' The insert runs on the caller's connection; whether it belongs to a larger unit of
            ' work depends on how that connection was set up.
            comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Updates a record with the same property-to-parameter mapping as _incluir, but using the
    ''' UPDATE text. Key properties of 0 go out as DBNull too, so the WHERE clause of that SQL
    ''' receives NULL for them.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ResgateDeChequeBO As ResgateDeChequeBO) Implements IResgateDeChequeDAL._alterar
        Dim comando As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With ResgateDeChequeBO
            If (.CdCliente <> Nothing) Then
                comando.Parameters("@Cd_Cliente").Value = .CdCliente
            Else
                comando.Parameters("@Cd_Cliente").Value = Convert.DBNull
            End If
            If (.CdContaAReceber <> Nothing) Then
                comando.Parameters("@Cd_ContaAReceber").Value = .CdContaAReceber
            Else
                comando.Parameters("@Cd_ContaAReceber").Value = Convert.DBNull
            End If
            If (.CdPessoaUsuaria <> Nothing) Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If (.CdResgateDeCheque <> Nothing) Then
                comando.Parameters("@Cd_ResgateDeCheque").Value = .CdResgateDeCheque
            Else
                comando.Parameters("@Cd_ResgateDeCheque").Value = Convert.DBNull
            End If
            If (.DtResgateCheque <> Nothing) Then
                comando.Parameters("@Dt_ResgateCheque").Value = .DtResgateCheque
            Else
                comando.Parameters("@Dt_ResgateCheque").Value = Convert.DBNull
            End If
            If (.NoRecebimento <> Nothing) Then
                comando.Parameters("@No_Recebimento").Value = .NoRecebimento
            Else
                comando.Parameters("@No_Recebimento").Value = Convert.DBNull
            End If
            If (.IcSincronizado <> Nothing) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
        End With

        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by the key pair. Unlike the query methods, the values are assigned unconditionally,
    ''' so a key of 0 is sent as 0 and not left off.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdResgateDeCheque As Integer) Implements IResgateDeChequeDAL._excluir
        ' The builder only declares @Cd_PessoaUsuaria and @Cd_ResgateDeCheque; the two lines below
        ' give them their values.
        Dim comando As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdResgateDeCheque)

        comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        comando.Parameters("@Cd_ResgateDeCheque").Value = CdResgateDeCheque
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Reports whether a record with the key pair exists by reading the first column of the first
    ''' row of the check query.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdResgateDeCheque As Integer) As Boolean Implements IResgateDeChequeDAL._existe
        Dim sql As String = ResgateDeChequeDALSQL._existeSQLSelect(CdPessoaUsuaria, CdResgateDeCheque)
        Dim cmd As New SqlClient.SqlCommand(sql, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        If (CdPessoaUsuaria <> Nothing) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If (CdResgateDeCheque <> Nothing) Then
            With cmd
                .Parameters.Add("@CdResgateDeCheque", System.Data.SqlDbType.Int)
                .Parameters("@CdResgateDeCheque").Value = CdResgateDeCheque
            End With
        End If

        ' Consulta
        Try
            ' When no row matches, ExecuteScalar returns Nothing, CStr turns that into an empty
            ' string, and the result is False. Any non-empty first value, for example "1", gives
            ' True.
            Dim Retorno As String = CStr(cmd.ExecuteScalar())
            If Retorno <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the identifier query, which has no parameters, and returns its single value as an
    ''' Integer.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IResgateDeChequeDAL._consultarIdentificador
        Dim sql As String = ResgateDeChequeDALSQL._consultarSQLSelectIdentificador()
        Dim cmd As New SqlClient.SqlCommand(sql, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))
        Try
            ' CInt(Nothing) is 0, so a query that returns no row yields 0.
            Return CInt(cmd.ExecuteScalar())
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads the stored checksum number for one record identified by the key pair, skipping zero
    ''' keys just as the other queries do.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdResgateDeCheque As Integer) As Integer Implements IResgateDeChequeDAL._obterNoCheckSum
        Dim sql As String = ResgateDeChequeDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdResgateDeCheque)
        Dim cmd As New SqlClient.SqlCommand(sql, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        If (CdPessoaUsuaria <> Nothing) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If (CdResgateDeCheque <> Nothing) Then
            With cmd
                .Parameters.Add("@CdResgateDeCheque", System.Data.SqlDbType.Int)
                .Parameters("@CdResgateDeCheque").Value = CdResgateDeCheque
            End With
        End If

        Try
            ' A NULL checksum comes back as 0. Otherwise the query runs a second time on the next
            ' line, and that second result is the one converted and returned.
            If IsDBNull(cmd.ExecuteScalar()) Then Return 0
            Return CInt(cmd.ExecuteScalar())
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Asks the database to recompute the checksum of a single record. The two key properties are
    ''' the only inputs, and a zero key is sent as DBNull.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ResgateDeChequeBO As ResgateDeChequeBO) Implements IResgateDeChequeDAL._atualizarCheckSumDeRegistroPAF
        Dim comando As System.Data.Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With ResgateDeChequeBO
            If (.CdPessoaUsuaria <> Nothing) Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If (.CdResgateDeCheque <> Nothing) Then
                comando.Parameters("@Cd_ResgateDeCheque").Value = .CdResgateDeCheque
            Else
                comando.Parameters("@Cd_ResgateDeCheque").Value = Convert.DBNull
            End If
        End With
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes the table-level checksum. The command has no parameters, so the statement applies
    ''' to the whole table.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IResgateDeChequeDAL._atualizarCheckSumDeTabelaPAF
        Dim comando As System.Data.Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Checks the table-level checksum. It returns True when the query's scalar equals 0, and False
    ''' otherwise, which is the starting value of CheckSumInvalido.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IResgateDeChequeDAL._validarCheckSumDeTabelaPAF
        Dim sql As String = ResgateDeChequeDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim cmd As New SqlClient.SqlCommand(sql, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))
        Dim CheckSumInvalido As Boolean = False
        Try
            ' ExecuteScalar returns Object, so comparing it with 0 is a late-bound comparison that
            ' VB resolves at run time.
            If (cmd.ExecuteScalar() = 0) Then CheckSumInvalido = True
            Return CheckSumInvalido
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Checks one record's checksum. Both key parameters are always declared, but each gets a value
    ''' only when its BO property is not Nothing. It returns True when the scalar equals 0.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ResgateDeChequeBO As ResgateDeChequeBO) As Boolean Implements IResgateDeChequeDAL._validarCheckSumDeRegistroPAF
        Dim sql As String = ResgateDeChequeDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim cmd As New SqlClient.SqlCommand(sql, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_ResgateDeCheque", SqlDbType.Int, 10, "Cd_ResgateDeCheque")
        With ResgateDeChequeBO
            ' A key of 0 leaves its parameter with no assigned Value, unlike
            ' _atualizarCheckSumDeRegistroPAF, which sends DBNull for it.
            If (.CdPessoaUsuaria <> Nothing) Then cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            If (.CdResgateDeCheque <> Nothing) Then cmd.Parameters("@Cd_ResgateDeCheque").Value = .CdResgateDeCheque
        End With
        Dim CheckSumInvalido As Boolean
        Try
            If (cmd.ExecuteScalar() = 0) Then CheckSumInvalido = True
            Return CheckSumInvalido
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads the state of a receipt identified by CdPessoaUsuaria and NoRecebimento. Both
    ''' parameters are always added, so 0 is passed through as a real value.
    ''' </summary>
    Private Function _consutarSituacaoRecebimento(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoRecebimento As Integer) As Boolean Implements IResgateDeChequeDAL._consutarSituacaoRecebimento
        Dim sql As String = ResgateDeChequeDALSQL._consutarSituacaoRecebimentoSQL(CdPessoaUsuaria, NoRecebimento)
        Dim cmd As New SqlClient.SqlCommand(sql, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        With cmd
            .Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int)
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        End With
        With cmd
            .Parameters.Add("@No_Recebimento", System.Data.SqlDbType.Int)
            .Parameters("@No_Recebimento").Value = NoRecebimento
        End With

        Try
            ' A NULL result gives False. Otherwise the query runs again and CBool converts its
            ' value, for example 1 to True and 0 to False.
            If IsDBNull(cmd.ExecuteScalar()) Then Return False
            Return CBool(cmd.ExecuteScalar())
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Writes the deposited flag of a receipt. All three parameters are always sent, with
    ''' IcDepositado as a SQL bit, so False is stored as 0 and not as NULL.
    ''' </summary>
    Private Sub _atualizarSituacaoRecebimento(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoRecebimento As Integer, IcDepositado As Boolean) Implements IResgateDeChequeDAL._atualizarSituacaoRecebimento
        Dim sql As String = ResgateDeChequeDALSQL._atualizarSituacaoRecebimentoSQL(CdPessoaUsuaria, NoRecebimento, IcDepositado)
        Dim cmd As New SqlClient.SqlCommand(sql, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        With cmd
            .Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int)
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        End With
        With cmd
            .Parameters.Add("@No_Recebimento", System.Data.SqlDbType.Int)
            .Parameters("@No_Recebimento").Value = NoRecebimento
        End With
        With cmd
            .Parameters.Add("@Ic_Depositado", System.Data.SqlDbType.Bit)
            .Parameters("@Ic_Depositado").Value = IcDepositado
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Builds the INSERT command with the seven parameter names that _incluir fills. Each name must
    ''' match a placeholder in the INSERT text from ResgateDeChequeDALSQL. The source-column names
    ''' only matter if the command is used with a data adapter.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = ResgateDeChequeDALSQL._consultarSQLInsert()
        Dim cmd As New SqlClient.SqlCommand(sql, DirectCast(conexao, System.Data.SqlClient.SqlConnection))
        cmd.Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
        cmd.Parameters.Add("@Cd_ContaAReceber", SqlDbType.Int, 10, "Cd_ContaAReceber")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_ResgateDeCheque", SqlDbType.Int, 10, "Cd_ResgateDeCheque")
        ' Declared as DateTime, whereas _consultar filters with SqlDbType.Date, so the time part
        ' of DtResgateCheque is kept on writes.
        cmd.Parameters.Add("@Dt_ResgateCheque", SqlDbType.DateTime, 10, "Dt_ResgateCheque")
        cmd.Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 2, "Ic_Sincronizado")
        Return cmd
    End Function

    ''' <summary>
    ''' Builds the UPDATE command with the same seven parameters as the insert builder. The two must
    ''' stay in step because _alterar fills them by name.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = ResgateDeChequeDALSQL._consultarSQLUpdate()
        Dim cmd As New SqlClient.SqlCommand(sql, DirectCast(conexao, System.Data.SqlClient.SqlConnection))
        cmd.Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
        cmd.Parameters.Add("@Cd_ContaAReceber", SqlDbType.Int, 10, "Cd_ContaAReceber")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_ResgateDeCheque", SqlDbType.Int, 10, "Cd_ResgateDeCheque")
        cmd.Parameters.Add("@Dt_ResgateCheque", SqlDbType.DateTime, 10, "Dt_ResgateCheque")
        cmd.Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 2, "Ic_Sincronizado")
        Return cmd
    End Function

    ''' <summary>
    ''' Builds the DELETE command with the two key parameters declared. The key arguments are not
    ''' read here; _excluir assigns the values once the command comes back.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdResgateDeCheque As Integer) As DbCommand
        Dim sql As String = ResgateDeChequeDALSQL._consultarSQLDelete()
        Dim cmd As New SqlClient.SqlCommand(sql, DirectCast(conexao, System.Data.SqlClient.SqlConnection))
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_ResgateDeCheque", SqlDbType.Int, 10, "Cd_ResgateDeCheque")
        Return cmd
    End Function


    ''' <summary>
    ''' Builds the command that recomputes one record's checksum, declaring the two key parameters
    ''' that _atualizarCheckSumDeRegistroPAF fills.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = ResgateDeChequeDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim cmd As New SqlClient.SqlCommand(sql, DirectCast(conexao, System.Data.SqlClient.SqlConnection))
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_ResgateDeCheque", SqlDbType.Int, 10, "Cd_ResgateDeCheque")
        Return cmd
    End Function

    ''' <summary>
    ''' Builds the parameterless command that recomputes the table-level checksum, which
    ''' _atualizarCheckSumDeTabelaPAF runs.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = ResgateDeChequeDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim cmd As New SqlClient.SqlCommand(sql, DirectCast(conexao, System.Data.SqlClient.SqlConnection))
        Return cmd
    End Function

#End Region
#End Region

End Class
