' Reads and writes withdrawal records in SQL Server over the connection held by BancoDeDados.
' SaqueConBanDALSQL builds each statement's text, and this code binds its parameters. Lookups add
' a typed parameter only for filter arguments that differ from their type's default, so for the
' same arguments the SQL builder and this code must agree on which placeholders exist. Insert and
' update fill a fixed set of parameters from a SaqueConBanBO, and fields left at their default
' become database NULL. Checksum members update or check record- and table-level checksums using
' the same user-code and withdrawal-number key pair.
Imports BriviLio.Valor.Comum

''' <summary>
''' Implements ISaqueConBanDAL with private members, so callers can reach this code only through the
''' interface.
''' </summary>
Public Class SaqueConBanDALSqlServer
    Implements ISaqueConBanDAL

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdPessoaUsuaria As Integer = 0, Optional CdTipoLanCCBancaria As Byte = 0, Optional DtSaqueInicial As Date = Nothing, Optional DtSaqueFinal As Date = Nothing, Optional NoLancamentoCaixaGeral As Integer = 0, Optional NoLanCcBancaria As Integer = 0, Optional NoSaqueConBan As Integer = 0) As Common.DbDataReader Implements ISaqueConBanDAL._consultar

        'Define o SQL
        Dim SQL As String = ""

        'Define o SQL (select)
        SQL = SaqueConBanDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdTipoLanCCBancaria, DtSaqueInicial, DtSaqueFinal, NoLancamentoCaixaGeral, NoLanCcBancaria, NoSaqueConBan)


        'Define o comando
        Dim comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        'Prepara a consulta de acordo com parametros
        If CdPessoaUsuaria <> Nothing Then
            ' For an Integer, "<> Nothing" means "<> 0", so user code 0 can never be used as a
            ' filter. These placeholders have no underscore, unlike the parameters of the insert
            ' and update commands.
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoLanCCBancaria <> Nothing Then
            With comando
                ' CdTipoLanCCBancaria is a Byte but is bound as SqlDbType.Int; the value widens
                ' without loss.
                .Parameters.Add("@CdTipoLanCCBancaria", SqlDbType.Int)
                .Parameters("@CdTipoLanCCBancaria").Value = CdTipoLanCCBancaria
            End With
        End If

        ' The date-range parameters are added only when both bounds are set. If only one bound is
        ' given, neither parameter is added. "And" evaluates both comparisons, which has no side
        ' effects here.
        If DtSaqueInicial <> Nothing And DtSaqueFinal <> Nothing Then
            With comando
                .Parameters.Add("@DtSaqueInicial", SqlDbType.DateTime)
                .Parameters.Add("@DtSaqueFinal", SqlDbType.DateTime)
                .Parameters("@DtSaqueInicial").Value = DtSaqueInicial
                .Parameters("@DtSaqueFinal").Value = DtSaqueFinal
            End With
        End If

        If NoLancamentoCaixaGeral <> Nothing Then
            With comando
                .Parameters.Add("@NoLancamentoCaixaGeral", SqlDbType.Int)
                .Parameters("@NoLancamentoCaixaGeral").Value = NoLancamentoCaixaGeral
            End With
        End If

        If NoLanCcBancaria <> Nothing Then
            With comando
                .Parameters.Add("@NoLanCcBancaria", SqlDbType.Int)
                .Parameters("@NoLanCcBancaria").Value = NoLanCcBancaria
            End With
        End If

        If NoSaqueConBan <> Nothing Then
            With comando
                .Parameters.Add("@NoSaqueConBan", SqlDbType.Int)
                .Parameters("@NoSaqueConBan").Value = NoSaqueConBan
            End With
        End If

        ' ExecuteReader runs the query at this point; the reader is returned unread and the caller
        ' owns it.
        Try
            'Executa a consulta de SaqueConBan
            Dim reader As SqlClient.SqlDataReader = comando.ExecuteReader

            'Retorna objeto DataRead com objeto
            Return reader

        Catch ex As SqlClient.SqlException
            ' A SqlException is replaced by an ExecuteSqlException built from the command and the
            ' error, with the original kept as the inner exception. Other exceptions are rethrown.
            ' Every member below handles errors the same way.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns a reader over the record with this user code and withdrawal number. A zero key
    ''' leaves its placeholder out of the command. The ByRef arguments are only read and never
    ''' reassigned.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoSaqueConBan As Integer) As Common.DbDataReader Implements ISaqueConBanDAL._obter

        'Define o SQL
        Dim SQL As String = ""

        'Define o SQL (select)
        SQL = SaqueConBanDALSQL._obterSQLSelect(CdPessoaUsuaria, NoSaqueConBan)


        'Define o comando
        Dim comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        'Prepara a consulta de acordo com parametros
        If CdPessoaUsuaria <> Nothing Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoSaqueConBan <> Nothing Then
            With comando
                .Parameters.Add("@NoSaqueConBan", SqlDbType.Int)
                .Parameters("@NoSaqueConBan").Value = NoSaqueConBan
            End With
        End If

        Try
            'Executa a consulta de SaqueConBan
            Dim reader As SqlClient.SqlDataReader = comando.ExecuteReader

            'Retorna objeto DataRead com objeto
            Return reader

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Inserts one record built from the BO. Each Integer or Date field equal to Nothing (0 or
    ''' DateTime.MinValue) is sent as NULL. Example: CdBanco = 0 is stored as NULL, not 0.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef SaqueConBanBO As SaqueConBanBO) Implements ISaqueConBanDAL._incluir

        ' The command arrives with all thirteen parameters already declared, and only their values
        ' are set here. A name that doesn't match a declared parameter makes the Parameters
        ' indexer throw.
        Dim comando As Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With SaqueConBanBO


            If .CdAgencia <> Nothing Then
                comando.Parameters("@Cd_Agencia").Value = .CdAgencia
            Else
                comando.Parameters("@Cd_Agencia").Value = Convert.DBNull
            End If


            If .CdBanco <> Nothing Then
                comando.Parameters("@Cd_Banco").Value = .CdBanco
            Else
                comando.Parameters("@Cd_Banco").Value = Convert.DBNull
            End If


            If .CdConta <> Nothing Then
                comando.Parameters("@Cd_Conta").Value = .CdConta
            Else
                comando.Parameters("@Cd_Conta").Value = Convert.DBNull
            End If


            If .CdPessoaUsuaria <> Nothing Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If


            If .CdTipoLanCCBancaria <> Nothing Then
                comando.Parameters("@Cd_TipoLanCCBancaria").Value = .CdTipoLanCCBancaria
            Else
                comando.Parameters("@Cd_TipoLanCCBancaria").Value = Convert.DBNull
            End If


            ' The test uses IsNot Nothing, so an empty string is stored as an empty string; only a
            ' null reference becomes NULL.
            If .DsHistorico IsNot Nothing Then
                comando.Parameters("@Ds_Historico").Value = .DsHistorico
            Else
                comando.Parameters("@Ds_Historico").Value = Convert.DBNull
            End If


            ' A Date equal to Nothing is DateTime.MinValue, and that default is sent as NULL.
            If .DtSaque <> Nothing Then
                comando.Parameters("@Dt_Saque").Value = .DtSaque
            Else
                comando.Parameters("@Dt_Saque").Value = Convert.DBNull
            End If


            'Tratamento especial para campo Boolean
            If IsDBNull(.IcSincronizado) = False Then
                ' IsDBNull is true only for DBNull.Value, so False is written as False. A
                ' comparison with Nothing, as the Integer fields use, would have turned False into
                ' NULL.
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If


            ' Like DsHistorico, only a null reference becomes NULL. The parameter is declared as
            ' VarChar with size 10.
            If .IdLancamento IsNot Nothing Then
                comando.Parameters("@Id_Lancamento").Value = .IdLancamento
            Else
                comando.Parameters("@Id_Lancamento").Value = Convert.DBNull
            End If


            If .NoLancamentoCaixaGeral <> Nothing Then
                comando.Parameters("@No_LancamentoCaixaGeral").Value = .NoLancamentoCaixaGeral
            Else
                comando.Parameters("@No_LancamentoCaixaGeral").Value = Convert.DBNull
            End If


            If .NoLanCcBancaria <> Nothing Then
                comando.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria
            Else
                comando.Parameters("@No_LanCcBancaria").Value = Convert.DBNull
            End If


            If .NoSaqueConBan <> Nothing Then
                comando.Parameters("@No_SaqueConBan").Value = .NoSaqueConBan
            Else
                comando.Parameters("@No_SaqueConBan").Value = Convert.DBNull
            End If


            ' Same IsDBNull rule as above: a withdrawal amount of 0 is stored as 0, not NULL.
            If IsDBNull(.VlSaque) = False Then
                comando.Parameters("@Vl_Saque").Value = .VlSaque
            Else
                comando.Parameters("@Vl_Saque").Value = Convert.DBNull
            End If

        End With

        Try
            'Executa o comando
            comando.ExecuteNonQuery()

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try


    End Sub

    ''' <summary>
    ''' Updates using the same thirteen parameters and the same rules for turning defaults into NULL
    ''' as _incluir. Key fields left at 0 are also sent as NULL. The SQL from _consultarSQLUpdate
    ''' decides which columns identify the row.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef SaqueConBanBO As SaqueConBanBO) Implements ISaqueConBanDAL._alterar


        Dim comando As Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With SaqueConBanBO


            If .CdAgencia <> Nothing Then
                comando.Parameters("@Cd_Agencia").Value = .CdAgencia
            Else
                comando.Parameters("@Cd_Agencia").Value = Convert.DBNull
            End If


            If .CdBanco <> Nothing Then
                comando.Parameters("@Cd_Banco").Value = .CdBanco
            Else
                comando.Parameters("@Cd_Banco").Value = Convert.DBNull
            End If


            If .CdConta <> Nothing Then
                comando.Parameters("@Cd_Conta").Value = .CdConta
            Else
                comando.Parameters("@Cd_Conta").Value = Convert.DBNull
            End If


            If .CdPessoaUsuaria <> Nothing Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If


            If .CdTipoLanCCBancaria <> Nothing Then
                comando.Parameters("@Cd_TipoLanCCBancaria").Value = .CdTipoLanCCBancaria
            Else
                comando.Parameters("@Cd_TipoLanCCBancaria").Value = Convert.DBNull
            End If


            If .DsHistorico IsNot Nothing Then
                comando.Parameters("@Ds_Historico").Value = .DsHistorico
            Else
                comando.Parameters("@Ds_Historico").Value = Convert.DBNull
            End If


            If .DtSaque <> Nothing Then
                comando.Parameters("@Dt_Saque").Value = .DtSaque
            Else
                comando.Parameters("@Dt_Saque").Value = Convert.DBNull
            End If


            'Tratamento especial para campo Boolean
            If IsDBNull(.IcSincronizado) = False Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If


            If .IdLancamento IsNot Nothing Then
                comando.Parameters("@Id_Lancamento").Value = .IdLancamento
            Else
                comando.Parameters("@Id_Lancamento").Value = Convert.DBNull
            End If


            If .NoLancamentoCaixaGeral <> Nothing Then
                comando.Parameters("@No_LancamentoCaixaGeral").Value = .NoLancamentoCaixaGeral
            Else
                comando.Parameters("@No_LancamentoCaixaGeral").Value = Convert.DBNull
            End If


            If .NoLanCcBancaria <> Nothing Then
                comando.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria
            Else
                comando.Parameters("@No_LanCcBancaria").Value = Convert.DBNull
            End If


            If .NoSaqueConBan <> Nothing Then
                comando.Parameters("@No_SaqueConBan").Value = .NoSaqueConBan
            Else
                comando.Parameters("@No_SaqueConBan").Value = Convert.DBNull
            End If


            If IsDBNull(.VlSaque) = False Then
                comando.Parameters("@Vl_Saque").Value = .VlSaque
            Else
                comando.Parameters("@Vl_Saque").Value = Convert.DBNull
            End If

        End With

        ' The affected-row count is discarded, so an update that matches no row returns without
        ' any signal.
        Try
            'Executa o comando
            comando.ExecuteNonQuery()

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Deletes by the key pair. Unlike insert and update, the values are bound directly with no
    ''' zero-to-NULL mapping, so a key of 0 is sent as 0.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoSaqueConBan As Integer) Implements ISaqueConBanDAL._excluir
        ' The builder receives the key arguments but doesn't use them. It only declares the two
        ' parameters, and their values are set on the lines below.
        Dim comando As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, NoSaqueConBan)


        comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        comando.Parameters("@No_SaqueConBan").Value = NoSaqueConBan

        Try
            'Executa o comando
            comando.ExecuteNonQuery()

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try


    End Sub

    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoSaqueConBan As Integer) As Boolean Implements ISaqueConBanDAL._existe

        'Define o SQL
        Dim SQL As String = ""

        'Define o comando que sera executado
        SQL = SaqueConBanDALSQL._existeSQLSelect(CdPessoaUsuaria, NoSaqueConBan)

        'Define o comando
        Dim comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        'Prepara a consulta de acordo com parametros
        If CdPessoaUsuaria <> Nothing Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoSaqueConBan <> Nothing Then
            With comando
                .Parameters.Add("@NoSaqueConBan", SqlDbType.Int)
                .Parameters("@NoSaqueConBan").Value = NoSaqueConBan
            End With
        End If

        ' ExecuteScalar returns Nothing when no row comes back, and assigning that to a String
        ' gives Nothing. VB string comparison treats Nothing like "", so the test yields False.
        ' Any non-empty first-column value yields True.
        Try
            'Executa o Select
            Dim resultado As String = comando.ExecuteScalar()

            'Testa se algum registro foi encontrado
            If resultado <> String.Empty Then
                'Registro encontrado
                Return True
            Else
                'Registro não encontrado
                Return False
            End If

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Runs the identifier query with no parameters and returns the first column of the first row.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ISaqueConBanDAL._consultarIdentificador
        Dim SQL As String = SaqueConBanDALSQL._consultarSQLSelectIdentificador()

        Dim comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        Try
            ' The Object result is converted to Integer implicitly; a missing row gives Nothing,
            ' which converts to 0.
            Return comando.ExecuteScalar

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads the checksum stored for one record, with the same zero-means-omitted rule for the key
    ''' pair as _obter.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoSaqueConBan As Integer) As Integer Implements ISaqueConBanDAL._obterNoCheckSum

        'Define o SQL
        Dim SQL As String = ""

        'Define o SQL (select)
        SQL = SaqueConBanDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NoSaqueConBan)


        'Define o comando
        Dim comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        'Prepara a consulta de acordo com parametros
        If CdPessoaUsuaria <> Nothing Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoSaqueConBan <> Nothing Then
            With comando
                .Parameters.Add("@NoSaqueConBan", SqlDbType.Int)
                .Parameters("@NoSaqueConBan").Value = NoSaqueConBan
            End With
        End If

        Try
            ' The query runs here only to test for DBNull, in which case the result is 0. Example:
            ' a NULL checksum column returns 0.
            If IsDBNull(comando.ExecuteScalar()) Then
                Return CType(0, Integer)
            End If

            ' The query runs a second time to produce the return value. Nothing (no row) is not
            ' DBNull and converts to 0 here.
            Return comando.ExecuteScalar

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the per-record checksum update for the BO's key pair. Keys left at 0 are sent as NULL,
    ''' as in _incluir.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef SaqueConBanBO As SaqueConBanBO) Implements ISaqueConBanDAL._atualizarCheckSumDeRegistroPAF
        Dim comando As Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With SaqueConBanBO


            If .CdPessoaUsuaria <> Nothing Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .NoSaqueConBan <> Nothing Then
                comando.Parameters("@No_SaqueConBan").Value = .NoSaqueConBan
            Else
                comando.Parameters("@No_SaqueConBan").Value = Convert.DBNull
            End If

        End With

        Try
            'Executa o comando
            comando.ExecuteNonQuery()

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-level checksum update; the command carries no parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ISaqueConBanDAL._atualizarCheckSumDeTabelaPAF
        Dim comando As Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)


        Try
            'Executa o comando
            comando.ExecuteNonQuery()

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the validation query's scalar equals 0. Example: a scalar of 2
    ''' returns False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ISaqueConBanDAL._validarCheckSumDeTabelaPAF

        'Define o SQL (select)
        Dim SQL As String = SaqueConBanDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        'Define o comando
        Dim comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        'Declara o objeto que receberá resultado do SQL
        Dim resultado As Boolean = False

        ' resultado starts as False, so only the single branch below can make the result True.
        Try
            'Testa o resultado do SQL
            If comando.ExecuteScalar = 0 Then
                resultado = True
            End If

            Return resultado

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Same zero-means-valid test, for one record. The SQL builder takes no key arguments, so both
    ''' placeholders are always declared, and zero keys become NULL.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef SaqueConBanBO As SaqueConBanBO) As Boolean Implements ISaqueConBanDAL._validarCheckSumDeRegistroPAF

        'Define o SQL
        Dim SQL As String = ""

        'Define o SQL (select)
        SQL = SaqueConBanDALSQL._selectValidarCheckSumDeRegistroPAFSQL()


        'Define o comando
        Dim comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        'Declara o objeto que receberá resultado do SQL
        Dim resultado As Boolean

        'Prepara comando de acordo com a conexão
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@No_SaqueConBan", SqlDbType.Int, 10, "No_SaqueConBan")

        'Prepara a consulta de acordo com parametros
        With SaqueConBanBO


            If .CdPessoaUsuaria <> Nothing Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .NoSaqueConBan <> Nothing Then
                comando.Parameters("@No_SaqueConBan").Value = .NoSaqueConBan
            Else
                comando.Parameters("@No_SaqueConBan").Value = Convert.DBNull
            End If

        End With

        Try
            'Testa o resultado do SQL
            If comando.ExecuteScalar = 0 Then
                ' resultado was never assigned, so it holds the Boolean default, False; any
                ' nonzero scalar therefore returns False.
                resultado = True
            End If

            Return resultado

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#Region "Métodos Adicionais"
    'Retorna o comando SQL para Incluir SaqueConBan
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand

        'Define a string de inclusão do registro no banco de dados
        Dim SQL As String = SaqueConBanDALSQL._consultarSQLInsert()

        'Declara um objeto que sera utilizado nas consultas
        Dim comando As New SqlClient.SqlCommand(SQL, conexao)


        'Prepara comando de acordo com a conexao
        comando.Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
        ' Size 10 has no effect on fixed-size types such as Int and DateTime. For VarChar, the
        ' size limits the length sent. The last argument is a source-column mapping used by data
        ' adapters, not by ExecuteNonQuery.
        comando.Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
        comando.Parameters.Add("@Cd_Conta", SqlDbType.Int, 10, "Cd_Conta")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_TipoLanCCBancaria", SqlDbType.Int, 10, "Cd_TipoLanCCBancaria")
        comando.Parameters.Add("@Ds_Historico", SqlDbType.VarChar, 50, "Ds_Historico")
        comando.Parameters.Add("@Dt_Saque", SqlDbType.DateTime, 10, "Dt_Saque")
        ' Bit is fixed-size, so the size 6 given here doesn't change what is sent.
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@Id_Lancamento", SqlDbType.VarChar, 10, "Id_Lancamento")
        comando.Parameters.Add("@No_LancamentoCaixaGeral", SqlDbType.Int, 10, "No_LancamentoCaixaGeral")
        comando.Parameters.Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")
        comando.Parameters.Add("@No_SaqueConBan", SqlDbType.Int, 10, "No_SaqueConBan")
        ' No Precision or Scale is set on this Decimal parameter, so SqlClient infers them from
        ' each value sent.
        comando.Parameters.Add("@Vl_Saque", SqlDbType.Decimal, 15, "Vl_Saque")


        'Retorna o comando de inclusão
        Return comando

    End Function

    'Retorna o comando SQL para Alterar SaqueConBan
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand

        'Define a string de alteração do registro no banco de dados
        Dim SQL As String = SaqueConBanDALSQL._consultarSQLUpdate()

        'Declara um objeto que sera utilizado nas consultas
        Dim comando As New SqlClient.SqlCommand(SQL, conexao)


        'Prepara comando de acordo com a conexao
        comando.Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
        ' Declares the same thirteen parameters as the insert builder, so _incluir and _alterar
        ' share one binding sequence. Adding a column means editing both builders and both
        ' binders.
        comando.Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
        comando.Parameters.Add("@Cd_Conta", SqlDbType.Int, 10, "Cd_Conta")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_TipoLanCCBancaria", SqlDbType.Int, 10, "Cd_TipoLanCCBancaria")
        comando.Parameters.Add("@Ds_Historico", SqlDbType.VarChar, 50, "Ds_Historico")
        comando.Parameters.Add("@Dt_Saque", SqlDbType.DateTime, 10, "Dt_Saque")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@Id_Lancamento", SqlDbType.VarChar, 10, "Id_Lancamento")
        comando.Parameters.Add("@No_LancamentoCaixaGeral", SqlDbType.Int, 10, "No_LancamentoCaixaGeral")
        comando.Parameters.Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")
        comando.Parameters.Add("@No_SaqueConBan", SqlDbType.Int, 10, "No_SaqueConBan")
        comando.Parameters.Add("@Vl_Saque", SqlDbType.Decimal, 15, "Vl_Saque")


        'Retorna o comando de alteração
        Return comando

    End Function

    'Retorna o comando SQL para Excluir SaqueConBan
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef NoSaqueConBan As Integer) As Common.DbCommand

        'Define a string de exclusão do registro no banco de dados
        Dim SQL As String = SaqueConBanDALSQL._consultarSQLDelete()

        'Declara um objeto que sera utilizado nas consultas
        Dim comando As New SqlClient.SqlCommand(SQL, conexao)

        'Prepara comando de acordo com a conexão
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ' Only the two key parameters are declared here, with no values; _excluir fills them in.
        comando.Parameters.Add("@No_SaqueConBan", SqlDbType.Int, 10, "No_SaqueConBan")


        'Retorna o comando de exclusão
        Return comando

    End Function

    ''' <summary>
    ''' Declares the two key parameters without values for _atualizarCheckSumDeRegistroPAF to fill;
    ''' the names with underscores must match the SQL from _selectUpDateCheckSumDeRegistroPAFSQL.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand

        'Define a string de atualização do checksum do registro no banco de dados
        Dim SQL As String = SaqueConBanDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        'Declara um objeto que sera utilizado nas consultas
        Dim comando As New SqlClient.SqlCommand(SQL, conexao)

        'Prepara comando de acordo com a conexão
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@No_SaqueConBan", SqlDbType.Int, 10, "No_SaqueConBan")

        'Retorna o comando de atualização
        Return comando

    End Function

    ''' <summary>
    ''' The table-level checksum command declares no parameters, so the SQL from
    ''' _selectUpDateCheckSumDeTabelaPAFSQL runs exactly as returned.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand

        'Define a string de atualização do checksum da tabela no banco de dados
        Dim SQL As String = SaqueConBanDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        'Declara um objeto que sera utilizado nas consultas
        Dim comando As New SqlClient.SqlCommand(SQL, conexao)

        'Retorna o comando de atualização
        Return comando

    End Function
#End Region


End Class
