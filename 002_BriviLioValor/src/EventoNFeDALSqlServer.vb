''' <summary>
''' Reads and writes EventoNFe rows in SQL Server for the IEventoNFeDAL contract through Private
''' members reached only via that interface. Every SQL text comes from EventoNFeDALSQL and runs on
''' the connection held by the BancoDeDados argument. Query methods add a parameter only for filters
''' that are set. Insert, update, delete and checksum commands come from private builders that
''' declare a fixed parameter list, which the calling method then fills, mostly mapping unset values
''' to DBNull. Each method wraps a SqlException in ExecuteSqlException, with a message built by
''' MergeSqlEParametro from the command and the error, and lets other exceptions propagate.
''' </summary>
Public Class EventoNFeDALSqlServer
    Implements IEventoNFeDAL

#Region "Interface IEventoNFeDAL"

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal NoNsu As Integer = Nothing, Optional ByVal DsChaveNfe As String = "", Optional ByVal DsCnpjOuCpf As String = "", Optional ByVal DsProtocolo As String = "", Optional ByVal HrAutorizacaoInicial As Date = Nothing, Optional ByVal HrAutorizacaoFinal As Date = Nothing, Optional ByVal HrEventoInicial As Date = Nothing, Optional ByVal HrEventoFinal As Date = Nothing, Optional ByVal NoNota As Integer = Nothing, Optional ByVal NoTipoEvento As Integer = Nothing) As Common.DbDataReader Implements IEventoNFeDAL._consultar

        ' The builder gets the same arguments that decide below which parameters exist, so its
        ' placeholders and these parameters must follow the same present-or-absent rules; a
        ' placeholder without a matching parameter makes SQL Server reject the query.
        Dim SQL As String = EventoNFeDALSQL._consultarSQLSelect(CdPessoaUsuaria, NoNsu, DsChaveNfe, DsCnpjOuCpf, DsProtocolo, HrAutorizacaoInicial, HrAutorizacaoFinal, HrEventoInicial, HrEventoFinal, NoNota, NoTipoEvento)
        ' Nothing here opens or closes the connection; BDados.Conexao must already be open, or
        ' ExecuteReader throws.
        Dim Cmd As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        'Adicionando parametros
        'CdPessoaUsuaria
        If CdPessoaUsuaria <> Nothing Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        'NoNsu
        If NoNsu <> Nothing Then
            With Cmd
                .Parameters.Add("@NoNsu", SqlDbType.Int)
                .Parameters("@NoNsu").Value = NoNsu
            End With
        End If

        'DsChaveNfe
        If DsChaveNfe.Trim <> vbNullString Then
            With Cmd
                .Parameters.Add("@DsChaveNfe", SqlDbType.VarChar)
                .Parameters("@DsChaveNfe").Value = DsChaveNfe
            End With
        End If

        'DsCnpjOuCpf
        If DsCnpjOuCpf.Trim <> vbNullString Then
            With Cmd
                .Parameters.Add("@DsCnpjOuCpf", SqlDbType.VarChar)
                .Parameters("@DsCnpjOuCpf").Value = DsCnpjOuCpf
            End With
        End If

        'DsProtocolo
        If DsProtocolo.Trim <> vbNullString Then
            With Cmd
                .Parameters.Add("@DsProtocolo", SqlDbType.VarChar)
                .Parameters("@DsProtocolo").Value = DsProtocolo
            End With
        End If

        'HrAutorizacao
        If HrAutorizacaoInicial <> Nothing And HrAutorizacaoFinal <> Nothing Then
            With Cmd
                .Parameters.Add("@HrAutorizacaoInicial", SqlDbType.DateTime)
                .Parameters.Add("@HrAutorizacaoFinal", SqlDbType.DateTime)
                .Parameters("@HrAutorizacaoInicial").Value = HrAutorizacaoInicial
                .Parameters("@HrAutorizacaoFinal").Value = HrAutorizacaoFinal

            End With
        End If
        'HrEvento
        If HrEventoInicial <> Nothing And HrEventoFinal <> Nothing Then
            With Cmd
                .Parameters.Add("@HrEventoInicial", SqlDbType.DateTime)
                .Parameters.Add("@HrEventoFinal", SqlDbType.DateTime)
                .Parameters("@HrEventoInicial").Value = HrEventoInicial
                .Parameters("@HrEventoFinal").Value = HrEventoFinal
            End With
        End If
        'NoNota
        If NoNota <> Nothing Then
            With Cmd
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If
        'NoTipoEvento
        If NoTipoEvento <> Nothing Then
            With Cmd
                .Parameters.Add("@NoTipoEvento", SqlDbType.Int)
                .Parameters("@NoTipoEvento").Value = NoTipoEvento
            End With
        End If
        Try

            ' The reader stays attached to BDados.Conexao; unless that connection allows multiple
            ' active result sets, no other command can run on it until this reader is closed.
            Return Cmd.ExecuteReader()
        Catch ex As SqlClient.SqlException
            ' Only SqlException is wrapped, keeping the original as the inner exception.
            Throw New ExecuteSqlException(Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex2 As Exception
            Throw ex2
        End Try

    End Function

    ''' <summary>
    ''' Reads rows for the key pair CdPessoaUsuaria and NoNsu and returns the open reader for the
    ''' caller to consume and close. As in _consultar, a key part equal to 0 adds no parameter, so
    ''' the text from _obterSQLSelect must treat that case the same way.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoNsu As Integer) As Common.DbDataReader Implements IEventoNFeDAL._obter

        Dim SQL As String = EventoNFeDALSQL._obterSQLSelect(CdPessoaUsuaria, NoNsu)
        Dim Cmd As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        'Adicionando parametros
        'CdPessoaUsuaria
        If CdPessoaUsuaria <> Nothing Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        'NoNsu
        If NoNsu <> Nothing Then
            With Cmd
                .Parameters.Add("@NoNsu", SqlDbType.Int)
                .Parameters("@NoNsu").Value = NoNsu
            End With
        End If

        Try

            Return Cmd.ExecuteReader()

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex2 As Exception
            Throw ex2
        End Try

    End Function

    ''' <summary>
    ''' Inserts one row from the EventoNFeBO fields. Every one of the twelve parameters declared by
    ''' _consultarComandoIncluir gets a value, so none reaches the server unset. Fields equal to
    ''' Nothing (0 for numbers, the default for dates) and Nothing strings become DBNull.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef EventoNFeBO As EventoNFeBO) Implements IEventoNFeDAL._incluir

        With EventoNFeBO
            'Instanciando o comando com os atributos da classe
            Dim Cmd As Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
            'CdPessoaUsuaria
            If .CdPessoaUsuaria <> Nothing Then
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            'DsChaveNfe
            If .DsChaveNfe IsNot Nothing Then
                Cmd.Parameters("@Ds_ChaveNfe").Value = .DsChaveNfe
            Else
                Cmd.Parameters("@Ds_ChaveNfe").Value = Convert.DBNull
            End If
            'DsCnpjOuCpf
            If .DsCnpjOuCpf IsNot Nothing Then
                Cmd.Parameters("@Ds_CnpjOuCpf").Value = .DsCnpjOuCpf
            Else
                Cmd.Parameters("@Ds_CnpjOuCpf").Value = Convert.DBNull
            End If
            'DsEvento
            If .DsEvento IsNot Nothing Then
                Cmd.Parameters("@Ds_Evento").Value = .DsEvento
            Else
                Cmd.Parameters("@Ds_Evento").Value = Convert.DBNull
            End If
            'DsProtocolo
            If .DsProtocolo IsNot Nothing Then
                Cmd.Parameters("@Ds_Protocolo").Value = .DsProtocolo
            Else
                Cmd.Parameters("@Ds_Protocolo").Value = Convert.DBNull
            End If
            'HrAutorizacao
            If .HrAutorizacao <> Nothing Then
                ' A Date at its default value counts as unset and is stored as NULL.
                Cmd.Parameters("@Hr_Autorizacao").Value = .HrAutorizacao
            Else
                Cmd.Parameters("@Hr_Autorizacao").Value = Convert.DBNull
            End If
            'HrEvento
            If .HrEvento <> Nothing Then
                Cmd.Parameters("@Hr_Evento").Value = .HrEvento
            Else
                Cmd.Parameters("@Hr_Evento").Value = Convert.DBNull
            End If
            'IcSincronizado
            If Not IsDBNull(.IcSincronizado) Then
                Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            'NoNsu
            If .NoNsu <> Nothing Then
                ' Example: NoNsu = 0 stores NULL in No_Nsu, while NoNsu = 7 stores 7.
                Cmd.Parameters("@No_Nsu").Value = .NoNsu
            Else
                Cmd.Parameters("@No_Nsu").Value = Convert.DBNull
            End If
            'NoSequenciaEvento
            If Not IsDBNull(.NoSequenciaEvento) Then
                Cmd.Parameters("@No_SequenciaEvento").Value = .NoSequenciaEvento
            Else
                Cmd.Parameters("@No_SequenciaEvento").Value = Convert.DBNull
            End If
            'NoTipoEvento
            If Not IsDBNull(.NoTipoEvento) Then
                Cmd.Parameters("@No_TipoEvento").Value = .NoTipoEvento
            Else
                Cmd.Parameters("@No_TipoEvento").Value = Convert.DBNull
            End If
            'NoVersaoLeiaute
            If Not IsDBNull(.NoVersaoLeiaute) Then
                Cmd.Parameters("@No_VersaoLeiaute").Value = .NoVersaoLeiaute
            Else
                Cmd.Parameters("@No_VersaoLeiaute").Value = Convert.DBNull
            End If

            'Tentando executar o comando
            Try
                ' The affected-row count is discarded, so a statement that changes no row raises
                ' no error here.
                Cmd.ExecuteNonQuery()
            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
            Catch ex2 As Exception
                Throw ex2
            End Try
        End With

    End Sub

    ''' <summary>
    ''' Updates using the same field-to-parameter mapping as _incluir, with text from
    ''' _consultarSQLUpdate, which decides which row changes. When a column is added or renamed,
    ''' both methods and both command builders must change together.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef EventoNFeBO As EventoNFeBO) Implements IEventoNFeDAL._alterar

        With EventoNFeBO
            'Instanciando o comando com os atributos da classe
            Dim Cmd As Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

            'CdPessoaUsuaria
            If .CdPessoaUsuaria <> Nothing Then
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            'DsChaveNfe
            If .DsChaveNfe IsNot Nothing Then
                Cmd.Parameters("@Ds_ChaveNfe").Value = .DsChaveNfe
            Else
                Cmd.Parameters("@Ds_ChaveNfe").Value = Convert.DBNull
            End If
            'DsCnpjOuCpf
            If .DsCnpjOuCpf IsNot Nothing Then
                Cmd.Parameters("@Ds_CnpjOuCpf").Value = .DsCnpjOuCpf
            Else
                Cmd.Parameters("@Ds_CnpjOuCpf").Value = Convert.DBNull
            End If
            'DsEvento
            If .DsEvento IsNot Nothing Then
                Cmd.Parameters("@Ds_Evento").Value = .DsEvento
            Else
                Cmd.Parameters("@Ds_Evento").Value = Convert.DBNull
            End If
            'DsProtocolo
            If .DsProtocolo IsNot Nothing Then
                Cmd.Parameters("@Ds_Protocolo").Value = .DsProtocolo
            Else
                Cmd.Parameters("@Ds_Protocolo").Value = Convert.DBNull
            End If
            'HrAutorizacao
            If .HrAutorizacao <> Nothing Then
                Cmd.Parameters("@Hr_Autorizacao").Value = .HrAutorizacao
            Else
                Cmd.Parameters("@Hr_Autorizacao").Value = Convert.DBNull
            End If
            'HrEvento
            If .HrEvento <> Nothing Then
                Cmd.Parameters("@Hr_Evento").Value = .HrEvento
            Else
                Cmd.Parameters("@Hr_Evento").Value = Convert.DBNull
            End If
            'IcSincronizado
            If Not IsDBNull(.IcSincronizado) Then
                Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            'NoNsu
            If .NoNsu <> Nothing Then
                Cmd.Parameters("@No_Nsu").Value = .NoNsu
            Else
                Cmd.Parameters("@No_Nsu").Value = Convert.DBNull
            End If
            'NoSequenciaEvento
            If Not IsDBNull(.NoSequenciaEvento) Then
                Cmd.Parameters("@No_SequenciaEvento").Value = .NoSequenciaEvento
            Else
                Cmd.Parameters("@No_SequenciaEvento").Value = Convert.DBNull
            End If
            'NoTipoEvento
            If Not IsDBNull(.NoTipoEvento) Then
                Cmd.Parameters("@No_TipoEvento").Value = .NoTipoEvento
            Else
                Cmd.Parameters("@No_TipoEvento").Value = Convert.DBNull
            End If
            'NoVersaoLeiaute
            If Not IsDBNull(.NoVersaoLeiaute) Then
                Cmd.Parameters("@No_VersaoLeiaute").Value = .NoVersaoLeiaute
            Else
                Cmd.Parameters("@No_VersaoLeiaute").Value = Convert.DBNull
            End If

            'Tentando executar o comando
            Try
                ' As in _incluir, an update that matches no row completes silently.
                Cmd.ExecuteNonQuery()
            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
            Catch ex2 As Exception
                Throw ex2
            End Try
        End With

    End Sub

    ''' <summary>
    ''' Deletes by the key pair. Unlike the insert and update paths, the values are assigned
    ''' directly, so a 0 is sent as 0 rather than NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoNsu As Integer) Implements IEventoNFeDAL._excluir

        'Instanciando o comando
        Dim Cmd As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, NoNsu)
        'CdPessoaUsuaria e NoNsu
        Cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        ' No_Nsu is declared BigInt in the delete command, so the Integer value is widened.
        Cmd.Parameters("@No_Nsu").Value = NoNsu
        'Tentando executar o comando
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex2 As Exception
            Throw ex2
        End Try

    End Sub

    ''' <summary>
    ''' Reports whether the key pair yields a value. ExecuteScalar returns the first column of the
    ''' first row, or Nothing when there is no row.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoNsu As Integer) As Boolean Implements IEventoNFeDAL._existe

        Dim SQL As String = EventoNFeDALSQL._existeSQLSelect(CdPessoaUsuaria, NoNsu)
        Dim Cmd As New SqlClient.SqlCommand(SQL, BDados.Conexao)
        Dim Qt As String
        'Adicionando parametros

        'CdPessoaUsuaria
        If CdPessoaUsuaria <> Nothing Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        'Nonsu
        If NoNsu <> Nothing Then
            With Cmd
                .Parameters.Add("@NoNsu", SqlDbType.Int)
                .Parameters("@NoNsu").Value = NoNsu
            End With
        End If
        Try

            ' The Object result is converted implicitly to String. A missing row gives Nothing,
            ' which VB string comparison treats as equal to String.Empty, so the method returns
            ' False; any non-empty value such as "1" returns True.
            Qt = Cmd.ExecuteScalar()

            If Not Qt = String.Empty Then
                Return True
            End If

            Return False
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex2 As Exception
            Throw ex2
        End Try

    End Function

    ''' <summary>
    ''' Returns the single value from _consultarSQLSelectIdentificador, converted implicitly to
    ''' Integer. With no parameters, the result depends only on the table contents, and a query with
    ''' no row yields Nothing, which converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IEventoNFeDAL._consultarIdentificador
        Dim SQL As String = EventoNFeDALSQL._consultarSQLSelectIdentificador()
        Dim Cmd As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        Try
            Return Cmd.ExecuteScalar()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex2 As Exception
            Throw ex2
        End Try
    End Function

#End Region

#Region "Interface ICheckSumNFeDAL"

    ''' <summary>
    ''' Returns the stored checksum number for the key pair, or 0 when the value is NULL or no row
    ''' exists; parameters follow the same skip-on-0 rule as _obter.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoNsu As Integer) As Integer Implements IEventoNFeDAL._obterNoCheckSum

        Dim SQL As String = EventoNFeDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NoNsu)
        Dim Cmd As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        'Adicionando parametros
        'CdPessoaUsuaria
        If CdPessoaUsuaria <> Nothing Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        'NoNsu
        If NoNsu <> Nothing Then
            With Cmd
                .Parameters.Add("@NoNsu", SqlDbType.Int)
                .Parameters("@NoNsu").Value = NoNsu
            End With
        End If

        Try
            'retornando do BD
            If IsDBNull(Cmd.ExecuteScalar) Then
                Return 0
            Else
                Return Cmd.ExecuteScalar
            End If
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex2 As Exception
            Throw ex2
        End Try

    End Function

    ''' <summary>
    '''Atualiza o checkSum de um Registro
    ''' </summary>
    ''' <param name="BDados"></param>
    ''' <param name="EventoNFeBO"></param>
    ''' <remarks></remarks>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef EventoNFeBO As EventoNFeBO) Implements IEventoNFeDAL._atualizarCheckSumDeRegistroPAF

        With EventoNFeBO
            'Instanciando o comando
            Dim Cmd As Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

            'CdPessoaUsuaria
            If .CdPessoaUsuaria <> Nothing Then
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' NoNsu
            If .NoNsu <> Nothing Then
                Cmd.Parameters("@No_Nsu").Value = .NoNsu
            Else
                Cmd.Parameters("@No_Nsu").Value = Convert.DBNull
            End If
            'Tentando executar o comando
            Try
                ' The row count is ignored, so a key matching no row is not reported.
                Cmd.ExecuteNonQuery()

            Catch ex As SqlClient.SqlException

                Throw New ExecuteSqlException(Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)

            Catch ex2 As Exception

                Throw ex2

            End Try
        End With

    End Sub

    ''' <summary>
    '''Atualiza o checkSum de toda a tabela
    ''' </summary>
    ''' <param name="BDados"></param>
    ''' <remarks></remarks>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IEventoNFeDAL._atualizarCheckSumDeTabelaPAF
        'Instanciando o comando
        Dim Cmd As Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        'Tentando executar o comando
        Try
            ' Runs the table-wide checksum statement with no parameters to fill; a failure
            ' surfaces as ExecuteSqlException like every other command here.
            Cmd.ExecuteNonQuery()

        Catch ex As SqlClient.SqlException

            Throw New ExecuteSqlException(Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)

        Catch ex2 As Exception

            Throw ex2

        End Try

    End Sub

    ''' <summary>
    ''' Valida o checkSum da tabela
    ''' </summary>
    ''' <param name="BDados"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IEventoNFeDAL._validarCheckSumDeTabelaPAF
        Dim SQL As String = EventoNFeDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim Cmd = New SqlClient.SqlCommand(SQL, BDados.Conexao)
        ' Starts False, so only a scalar equal to 0 returns True and any other number returns
        ' False. The test is late-bound on the Object result, and a missing row (Nothing) compares
        ' equal to 0, so it also gives True.
        Dim CheckSumDiferente As Boolean = False

        'Tentando executar o comando
        Try
            'retornando alguma linha

            If Cmd.ExecuteScalar() = 0 Then
                CheckSumDiferente = True
            End If

            Return CheckSumDiferente

        Catch ex As SqlClient.SqlException

            Throw New ExecuteSqlException(Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)

        Catch ex2 As Exception

            Throw ex2

        End Try
    End Function

    ''' <summary>
    ''' Valida o checkSum do ultimo registro cadastro
    ''' </summary>
    ''' <param name="BDados"></param>
    ''' <param name="EventoNFeBO"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef EventoNFeBO As EventoNFeBO) As Boolean Implements IEventoNFeDAL._validarCheckSumDeRegistroPAF
        ' Uses the same 0-means-True rule as _validarCheckSumDeTabelaPAF, scoped to one key pair
        ' from EventoNFeBO.
        Dim SQL As String = EventoNFeDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim Cmd = New SqlClient.SqlCommand(SQL, BDados.Conexao)
        ' A Boolean defaults to False, so only a scalar of 0 returns True.
        Dim CheckSumDiferente As Boolean
        With EventoNFeBO
            'CdPessoaUsuaria
            If .CdPessoaUsuaria <> Nothing Then
                ' A key part equal to 0 adds no parameter at all here, instead of DBNull; SQL text
                ' naming that placeholder would then raise a SqlException, wrapped below.
                ' AddWithValue infers the SQL type from the value, unlike the explicitly typed
                ' parameters elsewhere in this class.
                Cmd.Parameters.AddWithValue("@Cd_PessoaUsuaria", .CdPessoaUsuaria)
            End If
            ' NoNsu
            If .NoNsu <> Nothing Then
                Cmd.Parameters.AddWithValue("@No_Nsu", .NoNsu)
            End If
        End With
        'Tentando executar o comando
        Try
            'retornando alguma linha

            If Cmd.ExecuteScalar() = 0 Then
                CheckSumDiferente = True
            End If

            Return CheckSumDiferente

        Catch ex As SqlClient.SqlException

            Throw New ExecuteSqlException(Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)

        Catch ex2 As Exception

            Throw ex2

        End Try
    End Function

#End Region

#Region "Métodos Private"

    ''' <summary>
    ''' Declares the twelve insert parameters with type, size and source column name but no values,
    ''' and _incluir assigns every one. For VarChar, Size caps what is sent, so a 50-character key
    ''' would go out as its first 44 characters. For Int, BigInt, DateTime and Bit, the size has no
    ''' effect.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim SQL As String = EventoNFeDALSQL._consultarSQLInsert()
        Dim Cmd = New SqlClient.SqlCommand(SQL, conexao)

        'Parametros
        Cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Cmd.Parameters.Add("@Ds_ChaveNfe", SqlDbType.VarChar, 44, "Ds_ChaveNfe")
        Cmd.Parameters.Add("@Ds_CnpjOuCpf", SqlDbType.VarChar, 18, "Ds_CnpjOuCpf")
        Cmd.Parameters.Add("@Ds_Evento", SqlDbType.VarChar, 60, "Ds_Evento")
        Cmd.Parameters.Add("@Ds_Protocolo", SqlDbType.VarChar, 15, "Ds_Protocolo")
        Cmd.Parameters.Add("@Hr_Autorizacao", SqlDbType.DateTime, 10, "Hr_Autorizacao")
        Cmd.Parameters.Add("@Hr_Evento", SqlDbType.DateTime, 10, "Hr_Evento")
        Cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        ' No_Nsu is BigInt here and in the update and delete builders, while the per-row checksum
        ' builder declares it Int.
        Cmd.Parameters.Add("@No_Nsu", SqlDbType.BigInt, 15, "No_Nsu")
        Cmd.Parameters.Add("@No_SequenciaEvento", SqlDbType.Int, 10, "No_SequenciaEvento")
        Cmd.Parameters.Add("@No_TipoEvento", SqlDbType.Int, 10, "No_TipoEvento")
        Cmd.Parameters.Add("@No_VersaoLeiaute", SqlDbType.Decimal, 15, "No_VersaoLeiaute")

        Return Cmd

    End Function

    ''' <summary>
    ''' Mirrors _consultarComandoIncluir parameter for parameter and feeds _consultarSQLUpdate.
    ''' _alterar relies on each name existing, since indexing Parameters with an undeclared name
    ''' throws.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim SQL As String = EventoNFeDALSQL._consultarSQLUpdate()
        Dim Cmd = New SqlClient.SqlCommand(SQL, conexao)

        'Parametros
        Cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Cmd.Parameters.Add("@Ds_ChaveNfe", SqlDbType.VarChar, 44, "Ds_ChaveNfe")
        Cmd.Parameters.Add("@Ds_CnpjOuCpf", SqlDbType.VarChar, 18, "Ds_CnpjOuCpf")
        Cmd.Parameters.Add("@Ds_Evento", SqlDbType.VarChar, 60, "Ds_Evento")
        Cmd.Parameters.Add("@Ds_Protocolo", SqlDbType.VarChar, 15, "Ds_Protocolo")
        Cmd.Parameters.Add("@Hr_Autorizacao", SqlDbType.DateTime, 10, "Hr_Autorizacao")
        Cmd.Parameters.Add("@Hr_Evento", SqlDbType.DateTime, 10, "Hr_Evento")
        Cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Cmd.Parameters.Add("@No_Nsu", SqlDbType.BigInt, 15, "No_Nsu")
        Cmd.Parameters.Add("@No_SequenciaEvento", SqlDbType.Int, 10, "No_SequenciaEvento")
        Cmd.Parameters.Add("@No_TipoEvento", SqlDbType.Int, 10, "No_TipoEvento")
        Cmd.Parameters.Add("@No_VersaoLeiaute", SqlDbType.Decimal, 15, "No_VersaoLeiaute")

        Return Cmd

    End Function

    ''' <summary>
    ''' Declares only the two key parameters for _consultarSQLDelete, and _excluir fills both.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef NoNsu As Integer) As Common.DbCommand

        Dim SQL As String = EventoNFeDALSQL._consultarSQLDelete()
        Dim Cmd = New SqlClient.SqlCommand(SQL, conexao)

        'Parametros
        Cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Cmd.Parameters.Add("@No_Nsu", SqlDbType.BigInt, 15, "No_Nsu")

        Return Cmd

    End Function

    ''' <summary>
    ''' Declares the two key parameters for the per-row checksum update that
    ''' _atualizarCheckSumDeRegistroPAF fills, with No_Nsu typed Int.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim SQL As String = EventoNFeDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        Dim Cmd As New SqlClient.SqlCommand(SQL, conexao)

        'Parametros
        Cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Cmd.Parameters.Add("@No_Nsu", SqlDbType.Int, 10, "No_Nsu")

        Return Cmd

    End Function

    ''' <summary>
    ''' Wraps the table-wide checksum statement. It takes no parameters, so nothing needs filling
    ''' before _atualizarCheckSumDeTabelaPAF runs it.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim SQL As String = EventoNFeDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        Dim Cmd As New SqlClient.SqlCommand(SQL, conexao)

        Return Cmd

    End Function

#End Region

End Class
