''' <summary>
''' Reads and writes AutomacaoBomba records in SQL Server, moving data between AutomacaoBombaBO
''' objects and SqlClient commands that run on the connection held by BancoDeDados. All SQL text
''' comes from AutomacaoBombaDALSQL. The methods here only attach parameters, execute the command,
''' and turn the result into a reader, Boolean, Integer or String. For insert, update, delete and
''' the checksum updates, a private builder declares the parameters first, and the interface method
''' then fills their values from the BO or the codes passed in. The class never opens or closes the
''' connection, and every interface method rethrows SqlException as ExecuteSqlException.
''' </summary>
Public Class AutomacaoBombaDALSqlServer
    Implements IAutomacaoBombaDAL

    ''' <summary>
    ''' Consultar registros de AutomacaoBomba
    ''' </summary>
    ''' <param name="BDados">Conexão com o banco de dados</param>
    ''' <param name="CdAutomacaoBomba">Descrição do parâmetro</param>
    ''' <param name="CdPessoaUsuaria">Descrição do parâmetro</param>
    ''' <returns>DataReader com os registros</returns>
    ''' <remarks>Escopo padrão Public.</remarks>
    Private Function IAutomacaoBombaDAL__consultar(ByRef BDados As BancoDeDados,
                                                   Optional CdAutomacaoBomba As Integer = Nothing,
                                                   Optional CdPessoaUsuaria As Integer = Nothing) As System.Data.Common.DbDataReader _
Implements IAutomacaoBombaDAL._consultar
        '
        ' Obter comando de consulta de todos os dados dos Bicos
        Dim sql As String = AutomacaoBombaDALSQL._consultarSQLSelect(CdAutomacaoBomba, CdPessoaUsuaria)
        ' The SQL builder receives the same two codes that decide below which parameters are
        ' attached. The placeholders in the returned text and the parameters added here must
        ' agree: a placeholder with no matching parameter makes SqlClient fail when the command
        ' executes. The command is bound to BDados.Conexao as it stands, so the caller must have
        ' opened that connection already.
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)
        '
        If Not CdAutomacaoBomba = Nothing Then
            ' For an Integer, Nothing is 0, so a code of 0 counts as not supplied and no parameter
            ' is added. Calling with only BDados therefore attaches no parameters. Passing
            ' CdAutomacaoBomba = 5 adds @CdAutomacaoBomba with the value 5.
            With cmd
                .Parameters.Add("@CdAutomacaoBomba", SqlDbType.Int)
                .Parameters("@CdAutomacaoBomba").Value = CdAutomacaoBomba
            End With
        End If
        '
        If Not CdPessoaUsuaria = Nothing Then
            ' The select commands use parameter names without an underscore, such as
            ' @CdPessoaUsuaria. The insert, update, delete and checksum commands use underscored
            ' names, such as @Cd_PessoaUsuaria. Each name must match the text its own SQL builder
            ' returns.
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        '
        Try
            ' Executar comando de consulta
            Dim Reader As SqlClient.SqlDataReader = cmd.ExecuteReader()
            ' The reader is returned still open, and the caller owns it. ExecuteReader is called
            ' without CommandBehavior.CloseConnection, so closing the reader leaves the connection
            ' open. Unless the connection allows multiple active result sets, no other command can
            ' run on it until this reader is closed.
            Return Reader
            '
        Catch ex As SqlClient.SqlException
            '
            Dim mensagemDetalhe As String = Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex)
            ' The merged message combines the command with the SQL error, and the original
            ' SqlException is kept as the inner exception. Any other exception type skips this
            ' block and is rethrown by the next catch.
            Throw New ExecuteSqlException(mensagemDetalhe, ex)
            ' 
        Catch ex As Exception
            '
            Throw ex
            '
        End Try
        '
    End Function

    ''' <summary>
    ''' Obter registro de AutomacaoBomba
    ''' </summary>
    ''' <param name="BDados">Conexão com o banco de dados</param>
    ''' <param name="CdAutomacaoBomba">Descrição do parâmetro</param>
    ''' <param name="CdPessoaUsuaria">Descrição do parâmetro</param>
    ''' <returns>DataReader com o registro consultado</returns>
    ''' <remarks>Escopo padrão Public.</remarks>
    Public Function IAutomacaoBombaDAL__obter(ByRef BDados As BancoDeDados,
                                              ByRef CdAutomacaoBomba As Integer,
                                              ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader _
Implements IAutomacaoBombaDAL._obter
        '
        ' Obter comando de consulta de todos os dados da AutomacaoBomba
        Dim sql As String = AutomacaoBombaDALSQL._obterSQLSelect(CdAutomacaoBomba, CdPessoaUsuaria)
        ' This follows the same scheme as consultar, except that both codes are required ByRef
        ' arguments. A code of 0 still omits its parameter, exactly as in consultar, so the text
        ' from _obterSQLSelect must cope with either parameter being absent.
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)
        '
        If Not CdAutomacaoBomba = Nothing Then
            With cmd
                .Parameters.Add("@CdAutomacaoBomba", SqlDbType.Int)
                .Parameters("@CdAutomacaoBomba").Value = CdAutomacaoBomba
            End With
        End If
        '
        If Not CdPessoaUsuaria = Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        '
        Try
            ' Executar comando de consulta
            Return cmd.ExecuteReader()
            '
        Catch ex As SqlClient.SqlException
            '
            Dim mensagemDetalhe As String = Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex)
            ' The caller receives the same exception type here as from every other method in this
            ' class, so one handler for ExecuteSqlException covers all of them.
            Throw New ExecuteSqlException(mensagemDetalhe, ex)
            ' 
        Catch ex As Exception
            '
            Throw ex
            '
        End Try
        '
    End Function

    ''' <summary>
    ''' Incluir um registro de AutomacaoBomba
    ''' </summary>
    ''' <param name="BDados">Conexão com o banco de dados</param>
    ''' <param name="AutomacaoBombaBO">AutomacaoBombaBO com os dados a incluir</param>
    ''' <remarks>Escopo padrão Public.</remarks>
    Public Sub IAutomacaoBombaDAL__incluir(ByRef BDados As BancoDeDados,
                                           ByRef AutomacaoBombaBO As AutomacaoBombaBO) _
Implements IAutomacaoBombaDAL._incluir
        '
        ' Comando de inclusão
        Dim cmd As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
        '
        ' Parâmetros do comando
        With AutomacaoBombaBO
            '
            ' Definir valor de cada parâmetro
            If Not .CdAutomacaoBomba = Nothing Then
                ' The BO is mapped onto the 20 parameters that _consultarComandoIncluir declared.
                ' A code of 0 is written as NULL instead of 0. Looking up a name the builder did
                ' not add throws right at the lookup, before anything is executed.
                cmd.Parameters("@Cd_AutomacaoBomba").Value = .CdAutomacaoBomba
            Else
                cmd.Parameters("@Cd_AutomacaoBomba").Value = Convert.DBNull
            End If
            '
            If Not IsDBNull(.CdModeloAutomacaoBombas) Then
                ' For this field only DBNull.Value counts as missing. Unlike the code fields, a
                ' value of 0 is sent as 0.
                cmd.Parameters("@Cd_ModeloAutomacaoBombas").Value = .CdModeloAutomacaoBombas
            Else
                cmd.Parameters("@Cd_ModeloAutomacaoBombas").Value = Convert.DBNull
            End If
            '
            If Not .CdPessoaUsuaria = Nothing Then
                ' This uses the same zero rule as Cd_AutomacaoBomba: a CdPessoaUsuaria of 0
                ' becomes NULL in the inserted row.
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            '
            If Not .DtUltimoVerificacaoSemAbastecimento = Nothing Then
                ' If the property is a Date, Nothing compares equal to Date.MinValue (year 1).
                ' That value lies outside the range of SqlDbType.DateTime, which starts in 1753,
                ' so mapping it to NULL keeps the insert from failing on an unset date.
                cmd.Parameters("@Dt_UltimoVerificacaoSemAbastecimento").Value = .DtUltimoVerificacaoSemAbastecimento
            Else
                cmd.Parameters("@Dt_UltimoVerificacaoSemAbastecimento").Value = Convert.DBNull
            End If
            '
            If Not IsDBNull(.IcBloquearBicoQuandoFecharCaixa) Then
                ' Each flag is passed through unchanged unless it holds DBNull.Value. The flags
                ' that follow use the same test.
                cmd.Parameters("@Ic_BloquearBicoQuandoFecharCaixa").Value = .IcBloquearBicoQuandoFecharCaixa
            Else
                cmd.Parameters("@Ic_BloquearBicoQuandoFecharCaixa").Value = Convert.DBNull
            End If
            '
            If Not IsDBNull(.IcConfirmarPrecoNaAlteracao) Then
                cmd.Parameters("@Ic_ConfirmarPrecoNaAlteracao").Value = .IcConfirmarPrecoNaAlteracao
            Else
                cmd.Parameters("@Ic_ConfirmarPrecoNaAlteracao").Value = Convert.DBNull
            End If
            '
            If Not IsDBNull(.IcGerarAbastecimentoDasDiferencasDeEncerrante) Then
                cmd.Parameters("@Ic_GerarAbastecimentoDasDiferencasDeEncerrante").Value = .IcGerarAbastecimentoDasDiferencasDeEncerrante
            Else
                cmd.Parameters("@Ic_GerarAbastecimentoDasDiferencasDeEncerrante").Value = Convert.DBNull
            End If
            '
            If Not IsDBNull(.IcGerarErroNasDiferencasNegativasDeEncerrante) Then
                cmd.Parameters("@Ic_GerarErroNasDiferencasNegativasDeEncerrante").Value = .IcGerarErroNasDiferencasNegativasDeEncerrante
            Else
                cmd.Parameters("@Ic_GerarErroNasDiferencasNegativasDeEncerrante").Value = Convert.DBNull
            End If
            '
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            '
            If Not IsDBNull(.IcVerificarGabAntesFecharCaixa) Then
                cmd.Parameters("@Ic_VerificarGabAntesFecharCaixa").Value = .IcVerificarGabAntesFecharCaixa
            Else
                cmd.Parameters("@Ic_VerificarGabAntesFecharCaixa").Value = Convert.DBNull
            End If
            '
            If Not .NmComputadorAutomacao Is Nothing Then
                ' Only Nothing becomes NULL; an empty string is stored as an empty string. The
                ' parameter was declared with size 30, so SqlClient sends at most 30 characters: a
                ' 35-character name is stored as its first 30.
                cmd.Parameters("@Nm_ComputadorAutomacao").Value = .NmComputadorAutomacao
            Else
                cmd.Parameters("@Nm_ComputadorAutomacao").Value = Convert.DBNull
            End If
            '
            If Not IsDBNull(.NoCompativelPreset) Then
                cmd.Parameters("@No_CompativelPreset").Value = .NoCompativelPreset
            Else
                cmd.Parameters("@No_CompativelPreset").Value = Convert.DBNull
            End If
            '
            If Not IsDBNull(.NoContadorAutomacaoBombas) Then
                cmd.Parameters("@No_ContadorAutomacaoBombas").Value = .NoContadorAutomacaoBombas
            Else
                cmd.Parameters("@No_ContadorAutomacaoBombas").Value = Convert.DBNull
            End If
            '
            If Not .NoIP Is Nothing Then
                ' This is the same Nothing-versus-empty rule as Nm_ComputadorAutomacao. Here the
                ' declared size is 100 characters, and longer text is cut to that length.
                cmd.Parameters("@No_IP").Value = .NoIP
            Else
                cmd.Parameters("@No_IP").Value = Convert.DBNull
            End If
            '
            If Not IsDBNull(.NoModoEncontrarQuantidade) Then
                cmd.Parameters("@No_ModoEncontrarQuantidade").Value = .NoModoEncontrarQuantidade
            Else
                cmd.Parameters("@No_ModoEncontrarQuantidade").Value = Convert.DBNull
            End If
            '
            If Not IsDBNull(.NoPortaAutomacao) Then
                cmd.Parameters("@No_PortaAutomacao").Value = .NoPortaAutomacao
            Else
                cmd.Parameters("@No_PortaAutomacao").Value = Convert.DBNull
            End If
            '
            If Not IsDBNull(.QtAbastecimentosPerdidos) Then
                ' The counts and times are tested only for DBNull, so a 0 here is a real value and
                ' is stored as 0. The code fields, by contrast, turn 0 into NULL.
                cmd.Parameters("@Qt_AbastecimentosPerdidos").Value = .QtAbastecimentosPerdidos
            Else
                cmd.Parameters("@Qt_AbastecimentosPerdidos").Value = Convert.DBNull
            End If
            '
            If Not IsDBNull(.QtTempoVerificarAbastecimentosPerdidos) Then
                cmd.Parameters("@Qt_TempoVerificarAbastecimentosPerdidos").Value = .QtTempoVerificarAbastecimentosPerdidos
            Else
                cmd.Parameters("@Qt_TempoVerificarAbastecimentosPerdidos").Value = Convert.DBNull
            End If
            '
            If Not IsDBNull(.IcExcluirCartaoFechamentoCaixa) Then
                cmd.Parameters("@Ic_ExcluirCartaoFechamentoCaixa").Value = .IcExcluirCartaoFechamentoCaixa
            Else
                cmd.Parameters("@Ic_ExcluirCartaoFechamentoCaixa").Value = Convert.DBNull
            End If
            '
            If Not IsDBNull(.NoPorta) Then
                ' No_Porta and No_PortaAutomacao are two separate parameters and columns. Each one
                ' is filled from its own BO property.
                cmd.Parameters("@No_Porta").Value = .NoPorta
            Else
                cmd.Parameters("@No_Porta").Value = Convert.DBNull
            End If
            '
        End With
        '
        Try
            ' Executar comando de inclusão
            cmd.ExecuteNonQuery()
            '
        Catch ex As SqlClient.SqlException
            '
            Dim mensagemDetalhe As String = Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex)
            ' Because cmd is declared as DbCommand, MergeSqlEParametro receives the same command
            ' whose parameters were just filled, so the merged message can include the values that
            ' were sent.
            Throw New ExecuteSqlException(mensagemDetalhe, ex)
            ' 
        Catch ex As Exception
            '
            Throw ex
            '
        End Try
        '
    End Sub

    ''' <summary>
    ''' Alterar um registro de AutomacaoBomba
    ''' </summary>
    ''' <param name="BDados">Conexão com o banco de dados</param>
    ''' <param name="AutomacaoBombaBO">AutomacaoBombaBO com os dados a alterar</param>
    ''' <remarks>Escopo padrão Public.</remarks>
    Public Sub IAutomacaoBombaDAL__alterar(ByRef BDados As BancoDeDados,
                                           ByRef AutomacaoBombaBO As AutomacaoBombaBO) _
Implements IAutomacaoBombaDAL._alterar
        '
        ' Comando de alteração
        Dim cmd As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        '
        ' Parâmetros do comando
        With AutomacaoBombaBO
            '
            ' Definir valor de cada parâmetro
            If Not .CdAutomacaoBomba = Nothing Then
                ' The 20 assignments mirror incluir one for one. A new column has to be added
                ' here, in incluir, and in both command builders. The parameter names must also
                ' match those in _consultarSQLUpdate.
                cmd.Parameters("@Cd_AutomacaoBomba").Value = .CdAutomacaoBomba
            Else
                cmd.Parameters("@Cd_AutomacaoBomba").Value = Convert.DBNull
            End If
            '
            If Not IsDBNull(.CdModeloAutomacaoBombas) Then
                cmd.Parameters("@Cd_ModeloAutomacaoBombas").Value = .CdModeloAutomacaoBombas
            Else
                cmd.Parameters("@Cd_ModeloAutomacaoBombas").Value = Convert.DBNull
            End If
            '
            If Not .CdPessoaUsuaria = Nothing Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            '
            If Not .DtUltimoVerificacaoSemAbastecimento = Nothing Then
                ' This uses the same date rule as in incluir: an unset Date, which equals
                ' Date.MinValue, becomes NULL so that the DateTime parameter stays in range.
                cmd.Parameters("@Dt_UltimoVerificacaoSemAbastecimento").Value = .DtUltimoVerificacaoSemAbastecimento
            Else
                cmd.Parameters("@Dt_UltimoVerificacaoSemAbastecimento").Value = Convert.DBNull
            End If
            '
            If Not IsDBNull(.IcBloquearBicoQuandoFecharCaixa) Then
                cmd.Parameters("@Ic_BloquearBicoQuandoFecharCaixa").Value = .IcBloquearBicoQuandoFecharCaixa
            Else
                cmd.Parameters("@Ic_BloquearBicoQuandoFecharCaixa").Value = Convert.DBNull
            End If
            '
            If Not IsDBNull(.IcConfirmarPrecoNaAlteracao) Then
                cmd.Parameters("@Ic_ConfirmarPrecoNaAlteracao").Value = .IcConfirmarPrecoNaAlteracao
            Else
                cmd.Parameters("@Ic_ConfirmarPrecoNaAlteracao").Value = Convert.DBNull
            End If
            '
            If Not IsDBNull(.IcGerarAbastecimentoDasDiferencasDeEncerrante) Then
                cmd.Parameters("@Ic_GerarAbastecimentoDasDiferencasDeEncerrante").Value = .IcGerarAbastecimentoDasDiferencasDeEncerrante
            Else
                cmd.Parameters("@Ic_GerarAbastecimentoDasDiferencasDeEncerrante").Value = Convert.DBNull
            End If
            '
            If Not IsDBNull(.IcGerarErroNasDiferencasNegativasDeEncerrante) Then
                cmd.Parameters("@Ic_GerarErroNasDiferencasNegativasDeEncerrante").Value = .IcGerarErroNasDiferencasNegativasDeEncerrante
            Else
                cmd.Parameters("@Ic_GerarErroNasDiferencasNegativasDeEncerrante").Value = Convert.DBNull
            End If
            '
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            '
            If Not IsDBNull(.IcVerificarGabAntesFecharCaixa) Then
                cmd.Parameters("@Ic_VerificarGabAntesFecharCaixa").Value = .IcVerificarGabAntesFecharCaixa
            Else
                cmd.Parameters("@Ic_VerificarGabAntesFecharCaixa").Value = Convert.DBNull
            End If
            '
            If Not .NmComputadorAutomacao Is Nothing Then
                ' An empty string overwrites the stored name with an empty string. Only Nothing
                ' writes NULL.
                cmd.Parameters("@Nm_ComputadorAutomacao").Value = .NmComputadorAutomacao
            Else
                cmd.Parameters("@Nm_ComputadorAutomacao").Value = Convert.DBNull
            End If
            '
            If Not IsDBNull(.NoCompativelPreset) Then
                cmd.Parameters("@No_CompativelPreset").Value = .NoCompativelPreset
            Else
                cmd.Parameters("@No_CompativelPreset").Value = Convert.DBNull
            End If
            '
            If Not IsDBNull(.NoContadorAutomacaoBombas) Then
                cmd.Parameters("@No_ContadorAutomacaoBombas").Value = .NoContadorAutomacaoBombas
            Else
                cmd.Parameters("@No_ContadorAutomacaoBombas").Value = Convert.DBNull
            End If
            '
            If Not .NoIP Is Nothing Then
                cmd.Parameters("@No_IP").Value = .NoIP
            Else
                cmd.Parameters("@No_IP").Value = Convert.DBNull
            End If
            '
            If Not IsDBNull(.NoModoEncontrarQuantidade) Then
                cmd.Parameters("@No_ModoEncontrarQuantidade").Value = .NoModoEncontrarQuantidade
            Else
                cmd.Parameters("@No_ModoEncontrarQuantidade").Value = Convert.DBNull
            End If
            '
            If Not IsDBNull(.NoPortaAutomacao) Then
                cmd.Parameters("@No_PortaAutomacao").Value = .NoPortaAutomacao
            Else
                cmd.Parameters("@No_PortaAutomacao").Value = Convert.DBNull
            End If
            '
            If Not IsDBNull(.QtAbastecimentosPerdidos) Then
                cmd.Parameters("@Qt_AbastecimentosPerdidos").Value = .QtAbastecimentosPerdidos
            Else
                cmd.Parameters("@Qt_AbastecimentosPerdidos").Value = Convert.DBNull
            End If
            '
            If Not IsDBNull(.QtTempoVerificarAbastecimentosPerdidos) Then
                cmd.Parameters("@Qt_TempoVerificarAbastecimentosPerdidos").Value = .QtTempoVerificarAbastecimentosPerdidos
            Else
                cmd.Parameters("@Qt_TempoVerificarAbastecimentosPerdidos").Value = Convert.DBNull
            End If
            '
            If Not IsDBNull(.IcExcluirCartaoFechamentoCaixa) Then
                cmd.Parameters("@Ic_ExcluirCartaoFechamentoCaixa").Value = .IcExcluirCartaoFechamentoCaixa
            Else
                cmd.Parameters("@Ic_ExcluirCartaoFechamentoCaixa").Value = Convert.DBNull
            End If
            '
            If Not IsDBNull(.NoPorta) Then
                cmd.Parameters("@No_Porta").Value = .NoPorta
            Else
                cmd.Parameters("@No_Porta").Value = Convert.DBNull
            End If
            '
        End With
        '
        Try
            ' Executar comando de alteração
            cmd.ExecuteNonQuery()
            '
        Catch ex As SqlClient.SqlException
            '
            Dim mensagemDetalhe As String = Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex)
            ' The update runs with ExecuteNonQuery and its affected-row count is discarded. An
            ' update that matches no row therefore finishes without any error.
            Throw New ExecuteSqlException(mensagemDetalhe, ex)
            ' 
        Catch ex As Exception
            '
            Throw ex
            '
        End Try
        '
    End Sub

    ''' <summary>
    ''' Excluir um registro de AutomacaoBomba
    ''' </summary>
    ''' <param name="BDados">Conexão com o banco de dados</param>
    ''' <param name="CdAutomacaoBomba">Descrição do parâmetro</param>
    ''' <param name="CdPessoaUsuaria">Descrição do parâmetro</param>
    ''' <remarks>Escopo padrão Public.</remarks>
    Public Sub IAutomacaoBombaDAL__excluir(ByRef BDados As BancoDeDados,
                                           ByRef CdAutomacaoBomba As Integer,
                                           ByRef CdPessoaUsuaria As Integer) _
Implements IAutomacaoBombaDAL._excluir
        '
        ' Comando de exclusão
        Dim cmd As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdAutomacaoBomba, CdPessoaUsuaria)
        '
        ' Parâmetros do comando
        '
        cmd.Parameters("@Cd_AutomacaoBomba").Value = CdAutomacaoBomba
        ' Both values are set directly, with no zero check. A code of 0 is sent as 0 rather than
        ' NULL, unlike in incluir, alterar and the checksum methods. The codes passed to
        ' _consultarComandoExcluir do not set these values; this method does.
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        '
        Try
            ' Executar comando de exclusão
            cmd.ExecuteNonQuery()
            '
        Catch ex As SqlClient.SqlException
            '
            Dim mensagemDetalhe As String = Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex)
            Throw New ExecuteSqlException(mensagemDetalhe, ex)
            ' 
        Catch ex As Exception
            '
            Throw ex
            '
        End Try

        '
    End Sub

    ''' <summary>
    ''' Verificar existência de AutomacaoBomba
    ''' </summary>
    ''' <param name="BDados">Conexão com o banco de dados</param>
    ''' <param name="CdAutomacaoBomba">Descrição do parâmetro</param>
    ''' <param name="CdPessoaUsuaria">Descrição do parâmetro</param>
    ''' <returns>Existência do registro</returns>
    ''' <remarks>Escopo padrão Public.</remarks>
    Public Function IAutomacaoBombaDAL__existe(ByRef BDados As BancoDeDados,
                                               ByRef CdAutomacaoBomba As Integer,
                                               ByRef CdPessoaUsuaria As Integer) As Boolean _
Implements IAutomacaoBombaDAL._existe
        '
        Dim existe As String
        ' A Boolean initialised to Nothing is False. It becomes True only when the scalar yields
        ' non-empty text.
        Dim result As Boolean = Nothing
        ' This uses the same optional-parameter scheme as consultar: a code of 0 adds no
        ' parameter, so the text from _existeSQLSelect must match whichever parameters remain.
        Dim sql = AutomacaoBombaDALSQL._existeSQLSelect(CdAutomacaoBomba, CdPessoaUsuaria)
        Dim cmd = New SqlClient.SqlCommand(sql, BDados.Conexao)
        '
        If Not CdAutomacaoBomba = Nothing Then
            With cmd
                .Parameters.Add("@CdAutomacaoBomba", SqlDbType.Int)
                .Parameters("@CdAutomacaoBomba").Value = CdAutomacaoBomba
            End With
        End If
        '
        If Not CdPessoaUsuaria = Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        '
        Try
            ' Verificar existência e retornar
            existe = cmd.ExecuteScalar
            '
            If existe <> String.Empty Then
                ' When no row is found, ExecuteScalar returns Nothing. VB compares a Nothing
                ' string as equal to String.Empty, so the result stays False. If the first column
                ' of the first row is 1, existe becomes "1" and the method returns True. A column
                ' holding an empty string also returns False.
                result = True
            End If
            '
            Return result
            '
        Catch ex As SqlClient.SqlException
            '
            Dim mensagemDetalhe As String = Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex)
            Throw New ExecuteSqlException(mensagemDetalhe, ex)
            ' 
        Catch ex As Exception
            '
            Throw ex
            '
        End Try
        '
    End Function

    ''' <summary>
    ''' Consultar último identificador de AutomacaoBomba
    ''' </summary>
    ''' <param name="BDados">Conexão com o banco de dados</param>
    ''' <returns>Identificador</returns>
    ''' <remarks>Escopo padrão Public.</remarks>
    Public Function IAutomacaoBombaDAL__consultarIdentificador(ByRef BDados As BancoDeDados) As Integer _
Implements IAutomacaoBombaDAL._consultarIdentificador
        '
        ' Obter comando de consulta do último Identificador
        Dim sql As String = AutomacaoBombaDALSQL._consultarSQLSelectIdentificador()
        ' The command has no parameters. The scalar is converted implicitly to Integer on return,
        ' so a query that finds no row, where ExecuteScalar returns Nothing, yields 0.
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)
        '
        Try
            ' Executar comando de consulta de identificador
            Return cmd.ExecuteScalar
            '
        Catch ex As SqlClient.SqlException
            '
            Dim mensagemDetalhe As String = Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex)
            Throw New ExecuteSqlException(mensagemDetalhe, ex)
            ' 
        Catch ex As Exception
            '
            Throw ex
            '
        End Try
        '
    End Function

    ''' <summary>
    ''' Obter registro do
    ''' </summary>
    ''' <param name="BDados">Conexão com o banco de dados</param>
    ''' <param name="CdAutomacaoBomba">Descrição do parâmetro</param>
    ''' <param name="CdPessoaUsuaria">Descrição do parâmetro</param>
    ''' <returns>Número do CheckSum</returns>
    ''' <remarks>Escopo padrão Public.</remarks>
    Public Function IAutomacaoBombaDAL__obterNoCheckSum(ByRef BDados As BancoDeDados,
                                                        ByRef CdAutomacaoBomba As Integer,
                                                        ByRef CdPessoaUsuaria As Integer) As Integer _
Implements IAutomacaoBombaDAL._obterNoCheckSum
        '
        ' Obter comando de consulta do CheckSum da AutomacaoBomba
        Dim sql As String = AutomacaoBombaDALSQL._obterNoCheckSumSQLSelect(CdAutomacaoBomba, CdPessoaUsuaria)
        ' This follows the same optional-parameter rule as consultar: a code of 0 leaves its
        ' parameter out.
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)
        '
        If Not CdAutomacaoBomba = Nothing Then
            With cmd
                .Parameters.Add("@CdAutomacaoBomba", SqlDbType.Int)
                .Parameters("@CdAutomacaoBomba").Value = CdAutomacaoBomba
            End With
        End If
        '
        If Not CdPessoaUsuaria = Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        '
        Try
            ' Executar comando de consulta
            If IsDBNull(cmd.ExecuteScalar) Then
                ' Return Nothing from an Integer function gives 0. A NULL checksum and a stored
                ' checksum of 0 therefore reach the caller as the same value.
                Return Nothing
            Else
                ' The query runs a second time here to fetch the value, so two round trips are
                ' made whenever the first result is not DBNull. The returned Object is then
                ' converted to Integer.
                Return cmd.ExecuteScalar
            End If
            '
        Catch ex As SqlClient.SqlException
            '
            Dim mensagemDetalhe As String = Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex)
            Throw New ExecuteSqlException(mensagemDetalhe, ex)
            ' 
        Catch ex As Exception
            '
            Throw ex
            '
        End Try
        '
    End Function

    ''' <summary>
    ''' Atualizar Check Sum de registro PAF 
    ''' </summary>
    ''' <param name="BDados">Conexão com o banco de dados</param>
    ''' <param name="AutomacaoBombaBO">Descrição do parâmetro</param>
    ''' <remarks>Escopo padrão Public.</remarks>
    Public Sub IAutomacaoBombaDAL__atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                                                  ByRef AutomacaoBombaBO As AutomacaoBombaBO) _
Implements IAutomacaoBombaDAL._atualizarCheckSumDeRegistroPAF
        '
        ' Atualizar o CheckSum 
        '
        Dim cmd As System.Data.Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        '
        With AutomacaoBombaBO
            '
            ' Parâmetros de consulta
            If Not .CdAutomacaoBomba = Nothing Then
                ' Only the two key codes are parameters; the statement text supplies everything
                ' else. A code of 0 is sent as NULL.
                cmd.Parameters("@Cd_AutomacaoBomba").Value = .CdAutomacaoBomba
            Else
                cmd.Parameters("@Cd_AutomacaoBomba").Value = Convert.DBNull
            End If
            '
            If Not .CdPessoaUsuaria = Nothing Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            '
        End With
        '
        Try
            ' Executar comando de consulta
            cmd.ExecuteNonQuery()
            '
        Catch ex As SqlClient.SqlException
            '
            Dim mensagemDetalhe As String = Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex)
            Throw New ExecuteSqlException(mensagemDetalhe, ex)
            ' 
        Catch ex As Exception
            '
            Throw ex
            '
        End Try
        '
    End Sub

    ''' <summary>
    ''' Atualizar Check Sum de tabela PAF 
    ''' </summary>
    ''' <param name="BDados">Conexão com o banco de dados</param>
    ''' <remarks>Escopo padrão Public.</remarks>
    Public Sub IAutomacaoBombaDAL__atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) _
Implements IAutomacaoBombaDAL._atualizarCheckSumDeTabelaPAF
        '
        ' Atualizar o CheckSum 
        '
        Dim cmd As System.Data.Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        '
        Try
            ' Executar comando de consulta
            cmd.ExecuteNonQuery()
            '
        Catch ex As SqlClient.SqlException
            '
            Dim mensagemDetalhe As String = Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex)
            ' The table-level checksum command has no parameters at all. The complete statement
            ' text comes from _selectUpDateCheckSumDeTabelaPAFSQL.
            Throw New ExecuteSqlException(mensagemDetalhe, ex)
            ' 
        Catch ex As Exception
            '
            Throw ex
            '
        End Try
        '
    End Sub


    ''' <summary>
    ''' Validar Check Sum de tabela PAF
    ''' </summary>
    ''' <param name="BDados">Conexão com o banco de dados</param>
    ''' <remarks>Escopo padrão Public.</remarks>
    Public Function IAutomacaoBombaDAL__validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean _
Implements IAutomacaoBombaDAL._validarCheckSumDeTabelaPAF
        '
        ' Obter comando de consulta de validação.
        '
        Dim sql As String = AutomacaoBombaDALSQL._selectValidarCheckSumDeTabelaPAFSQL
        '
        Dim cmd = New SqlClient.SqlCommand(sql, BDados.Conexao)
        '
        Dim ValidadoCheckSum As Boolean = Nothing
        '

        Try
            '
            'Verificar se o CheckSum da tabela PAF está correto
            If cmd.ExecuteScalar = 0 Then
                ' The check counts as valid only when the scalar equals 0. A scalar of 3, for
                ' example, leaves ValidadoCheckSum at False, its Nothing default, and that is what
                ' the method returns.
                ValidadoCheckSum = True
            End If
            '
            Return ValidadoCheckSum
            '
        Catch ex As SqlClient.SqlException
            '
            Dim mensagemDetalhe As String = Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex)
            Throw New ExecuteSqlException(mensagemDetalhe, ex)
            ' 
        Catch ex As Exception
            '
            Throw ex
            '
        End Try
        '
    End Function

    ''' <summary>
    ''' Validar Check Sum de registro PAF 
    ''' </summary>
    ''' <param name="BDados">Conexão com o banco de dados</param>
    ''' <remarks>Escopo padrão Public.</remarks>
    Public Function IAutomacaoBombaDAL__validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                                                     ByRef AutomacaoBombaBO As AutomacaoBombaBO) As Boolean _
Implements IAutomacaoBombaDAL._validarCheckSumDeRegistroPAF
        '
        ' Obter comando de consulta de validação.
        '
        Dim sql As String = AutomacaoBombaDALSQL._selectValidarCheckSumDeRegistroPAFSQL
        '
        Dim cmd = New SqlClient.SqlCommand(sql, BDados.Conexao)
        '
        Dim ValidadoCheckSum As Boolean = Nothing
        '
        cmd.Parameters.Add("@Cd_AutomacaoBomba", SqlDbType.Int)
        ' Both parameters are declared here, before any value is set, so each one is always
        ' present in the command. The With block below only fills in values, using NULL for a code
        ' of 0.
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
        '
        With AutomacaoBombaBO
            '
            ' Parâmetros de consulta
            If Not .CdAutomacaoBomba = Nothing Then
                cmd.Parameters("@Cd_AutomacaoBomba").Value = .CdAutomacaoBomba
            Else
                cmd.Parameters("@Cd_AutomacaoBomba").Value = Convert.DBNull
            End If
            '
            If Not .CdPessoaUsuaria = Nothing Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            '
        End With
        '

        Try
            '
            'Verificar se o CheckSumDeRegistroPAF está correto
            If cmd.ExecuteScalar = 0 Then
                ' The rule is the same as for the table check: a scalar of 0 means the record's
                ' checksum matched, and any other value returns False.
                ValidadoCheckSum = True
            End If
            '
            Return ValidadoCheckSum
            '
        Catch ex As SqlClient.SqlException
            '
            Dim mensagemDetalhe As String = Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex)
            Throw New ExecuteSqlException(mensagemDetalhe, ex)
            ' 
        Catch ex As Exception
            '
            Throw ex
            '
        End Try
        '
    End Function

    ''' <summary>
    ''' Returns the scalar from SelectVerificarDiferencaDeContadorAbastecimentoEAutomacao as a
    ''' String. A NULL result is reported as "0". The query takes no parameters.
    ''' </summary>
    Private Function IAutomacaoBombaDAL__verificarDiferencaDeContadorAbastecimentoEAutomacao(ByRef BDados As BancoDeDados) As String _
Implements IAutomacaoBombaDAL._verificarDiferencaDeContadorAbastecimentoEAutomacao
        '  Obter comando de consulta das informações  
        '
        Dim sql As String = AutomacaoBombaDALSQL.SelectVerificarDiferencaDeContadorAbastecimentoEAutomacao
        ' The command is bound to the caller's connection exactly as in the other methods. No
        ' parameters are attached, so the SQL text must be complete on its own.
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)


        ' The query runs once to test for DBNull, and again to fetch the value when the first
        ' result is not DBNull.
        Try
            '
            ' Executar comando de consulta
            If IsDBNull(cmd.ExecuteScalar) Then
                ' Because the function returns a String, the literal 0 reaches the caller as "0".
                Return 0
            Else
                ' This second execution converts the scalar to String. A numeric difference of 12,
                ' for example, becomes "12".
                Return cmd.ExecuteScalar
            End If
            '
        Catch ex As SqlClient.SqlException
            '
            Dim mensagemDetalhe As String = Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex)
            Throw New ExecuteSqlException(mensagemDetalhe, ex)
            ' 
        Catch ex As Exception
            '
            Throw ex
            '
        End Try
        '
    End Function


    ''' <summary>
    ''' Obter o computador da automação
    ''' </summary>
    ''' <param name="BDados">Conexão com o banco de dados</param>
    ''' <remarks>Escopo padrão Public.</remarks>
    Private Function IAutomacaoBombaDAL__obterComputadorDaAutomacao(ByRef BDados As BancoDeDados, ByRef AutomacaoBombaBO As AutomacaoBombaBO) As String _
Implements IAutomacaoBombaDAL._obterComputadorDaAutomacao
        '  Obter comando de consulta das informações  
        '
        '
        Dim sql As String = AutomacaoBombaDALSQL.SelectObterComputadorDaAtomacao
        ' The text comes from SelectObterComputadorDaAtomacao. Unlike the select methods above,
        ' this one always attaches both underscored parameters.
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)

        ' Each code is always added as a parameter. A value of 0 becomes NULL instead of being
        ' left out, so the SQL text must declare both @Cd_AutomacaoBomba and @Cd_PessoaUsuaria.
        With AutomacaoBombaBO

            ' Parâmetros de consulta
            If Not .CdAutomacaoBomba = Nothing Then
                '
                cmd.Parameters.Add("@Cd_AutomacaoBomba", SqlDbType.Int)
                cmd.Parameters("@Cd_AutomacaoBomba").Value = .CdAutomacaoBomba

            Else

                cmd.Parameters.Add("@Cd_AutomacaoBomba", SqlDbType.Int)
                cmd.Parameters("@Cd_AutomacaoBomba").Value = Convert.DBNull

            End If
            '
            '
            If Not .CdPessoaUsuaria = Nothing Then
                '
                cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria

            Else

                cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull

            End If


        End With


        ' A NULL column value returns String.Empty. When no row is found, ExecuteScalar returns
        ' Nothing, IsDBNull(Nothing) is False, and the method returns Nothing rather than
        ' String.Empty.
        Try
            '
            ' Executar comando de consulta
            If IsDBNull(cmd.ExecuteScalar) = False Then
                '
                Return cmd.ExecuteScalar
                '
            End If
            '
            Return String.Empty
            '
        Catch ex As SqlClient.SqlException
            '
            Dim mensagemDetalhe As String = Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex)
            Throw New ExecuteSqlException(mensagemDetalhe, ex)
            ' 
        Catch ex As Exception
            '
            Throw ex
            '
        End Try
        '

    End Function


    ''' <summary>
    ''' The signature takes CdPessoaUsuaria first and CdAutomacaoBomba second, the reverse of the
    ''' other methods. Callers that pass arguments by position must keep this order.
    ''' </summary>
    Private Sub IAutomacaoBombaDAL__atualizarDtUltimoVerificacaoSemAbastecimento(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, ByRef CdAutomacaoBomba As Integer) _
    Implements IAutomacaoBombaDAL._atualizarDtUltimoVerificacaoSemAbastecimento

        ' The statement text is fixed. Both codes are always sent, even when one is 0.
        Dim sql As String = AutomacaoBombaDALSQL.AtualizarDtUltimoVerificacaoSemAbastecimentoSQL

        Dim cmd = New SqlClient.SqlCommand(sql, BDados.Conexao)

        '
        ' Parâmetros do comando
        '

        With cmd
            ' 
            ' Parametro da pessoa usuaria         
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            ' The parameter names here have no underscore, matching
            ' AtualizarDtUltimoVerificacaoSemAbastecimentoSQL rather than the underscored update
            ' builders.
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            ' 
            ' Parametro de automacao
            .Parameters.Add("@CdAutomacaoBomba", SqlDbType.Int)
            ' No zero check is made, so a CdAutomacaoBomba of 0 is sent as 0.
            .Parameters("@CdAutomacaoBomba").Value = CdAutomacaoBomba
            '
        End With
        '

        Try
            '
            ' Executar comando da consulta do banco.
            cmd.ExecuteNonQuery()
            '
        Catch ex As SqlClient.SqlException
            '
            Dim mensagemDetalhe As String = Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex)
            Throw New ExecuteSqlException(mensagemDetalhe, ex)
            ' 
        Catch ex As Exception
            '
            Throw ex
            '
        End Try

    End Sub


#Region "Comando de Consulta da Inclusão de Dados"

    ''' <summary>
    ''' Obter comando de inclusão de dados
    ''' </summary>
    ''' <param name="conexao">Conexão com o banco de dados</param>
    ''' <returns>DbCommand com comando de inclusão a executar</returns>
    ''' <remarks>Escopo local.</remarks>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        '
        ' Obter comando de inclusão da tabela AutomacaoBomba
        Dim sql As String = AutomacaoBombaDALSQL._consultarSQLInsert
        ' The four-argument Add sets the name, the type, the size and a source column. The source
        ' column matters only when a DataAdapter fills values from a DataRow; here incluir assigns
        ' every value by hand.
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, conexao)
        '
        ' Definir parâmetros do comando
        With cmd.Parameters
            '
            .Add("@Cd_AutomacaoBomba", SqlDbType.Int, 10, "Cd_AutomacaoBomba")
            .Add("@Cd_ModeloAutomacaoBombas", SqlDbType.Int, 10, "Cd_ModeloAutomacaoBombas")
            .Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            ' For fixed-size types such as Int, DateTime and Bit, SqlClient ignores the size
            ' argument. Only the VarChar sizes limit what is sent.
            .Add("@Dt_UltimoVerificacaoSemAbastecimento", SqlDbType.DateTime, 10, "Dt_UltimoVerificacaoSemAbastecimento")
            .Add("@Ic_BloquearBicoQuandoFecharCaixa", SqlDbType.Bit, 6, "Ic_BloquearBicoQuandoFecharCaixa")
            .Add("@Ic_ConfirmarPrecoNaAlteracao", SqlDbType.Bit, 6, "Ic_ConfirmarPrecoNaAlteracao")
            .Add("@Ic_GerarAbastecimentoDasDiferencasDeEncerrante", SqlDbType.Bit, 6, "Ic_GerarAbastecimentoDasDiferencasDeEncerrante")
            .Add("@Ic_GerarErroNasDiferencasNegativasDeEncerrante", SqlDbType.Bit, 6, "Ic_GerarErroNasDiferencasNegativasDeEncerrante")
            .Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Add("@Ic_VerificarGabAntesFecharCaixa", SqlDbType.Bit, 6, "Ic_VerificarGabAntesFecharCaixa")
            ' A size of 30 caps the text sent for Nm_ComputadorAutomacao at 30 characters.
            .Add("@Nm_ComputadorAutomacao", SqlDbType.VarChar, 30, "Nm_ComputadorAutomacao")
            .Add("@No_CompativelPreset", SqlDbType.Int, 10, "No_CompativelPreset")
            .Add("@No_ContadorAutomacaoBombas", SqlDbType.Int, 10, "No_ContadorAutomacaoBombas")
            ' No_IP is capped at 100 characters by this size.
            .Add("@No_IP", SqlDbType.VarChar, 100, "No_IP")
            .Add("@No_ModoEncontrarQuantidade", SqlDbType.Int, 10, "No_ModoEncontrarQuantidade")
            .Add("@No_PortaAutomacao", SqlDbType.Int, 10, "No_PortaAutomacao")
            .Add("@Qt_AbastecimentosPerdidos", SqlDbType.Int, 10, "Qt_AbastecimentosPerdidos")
            .Add("@Qt_TempoVerificarAbastecimentosPerdidos", SqlDbType.Int, 10, "Qt_TempoVerificarAbastecimentosPerdidos")
            .Add("@Ic_ExcluirCartaoFechamentoCaixa", SqlDbType.Bit, 6, "Ic_ExcluirCartaoFechamentoCaixa")
            .Add("@No_Porta", SqlDbType.Int, 10, "No_Porta")
            '
        End With
        '
        ' Retornar comando
        Return cmd
        '
    End Function

#End Region

#Region "Comando de Consulta da Alteração de Dados"

    ''' <summary>
    ''' Obter comando de alteração de dados
    ''' </summary>
    ''' <param name="conexao">Conexão com o banco de dados</param>
    ''' <returns>DbCommand com comando de alteração a executar</returns>
    ''' <remarks>Escopo local.</remarks>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        '
        ' Obter comando de alteração da tabela AutomacaoBomba
        Dim sql As String = AutomacaoBombaDALSQL._consultarSQLUpdate
        ' The update command declares the same 20 parameters, in the same order, as the insert
        ' command. Both lists must change together with alterar and incluir.
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, conexao)
        '
        ' Definir parâmetros do comando
        With cmd.Parameters
            '
            .Add("@Cd_AutomacaoBomba", SqlDbType.Int, 10, "Cd_AutomacaoBomba")
            .Add("@Cd_ModeloAutomacaoBombas", SqlDbType.Int, 10, "Cd_ModeloAutomacaoBombas")
            .Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Add("@Dt_UltimoVerificacaoSemAbastecimento", SqlDbType.DateTime, 10, "Dt_UltimoVerificacaoSemAbastecimento")
            .Add("@Ic_BloquearBicoQuandoFecharCaixa", SqlDbType.Bit, 6, "Ic_BloquearBicoQuandoFecharCaixa")
            .Add("@Ic_ConfirmarPrecoNaAlteracao", SqlDbType.Bit, 6, "Ic_ConfirmarPrecoNaAlteracao")
            .Add("@Ic_GerarAbastecimentoDasDiferencasDeEncerrante", SqlDbType.Bit, 6, "Ic_GerarAbastecimentoDasDiferencasDeEncerrante")
            .Add("@Ic_GerarErroNasDiferencasNegativasDeEncerrante", SqlDbType.Bit, 6, "Ic_GerarErroNasDiferencasNegativasDeEncerrante")
            .Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Add("@Ic_VerificarGabAntesFecharCaixa", SqlDbType.Bit, 6, "Ic_VerificarGabAntesFecharCaixa")
            .Add("@Nm_ComputadorAutomacao", SqlDbType.VarChar, 30, "Nm_ComputadorAutomacao")
            .Add("@No_CompativelPreset", SqlDbType.Int, 10, "No_CompativelPreset")
            .Add("@No_ContadorAutomacaoBombas", SqlDbType.Int, 10, "No_ContadorAutomacaoBombas")
            .Add("@No_IP", SqlDbType.VarChar, 100, "No_IP")
            .Add("@No_ModoEncontrarQuantidade", SqlDbType.Int, 10, "No_ModoEncontrarQuantidade")
            .Add("@No_PortaAutomacao", SqlDbType.Int, 10, "No_PortaAutomacao")
            .Add("@Qt_AbastecimentosPerdidos", SqlDbType.Int, 10, "Qt_AbastecimentosPerdidos")
            .Add("@Qt_TempoVerificarAbastecimentosPerdidos", SqlDbType.Int, 10, "Qt_TempoVerificarAbastecimentosPerdidos")
            .Add("@Ic_ExcluirCartaoFechamentoCaixa", SqlDbType.Bit, 6, "Ic_ExcluirCartaoFechamentoCaixa")
            .Add("@No_Porta", SqlDbType.Int, 10, "No_Porta")
            '
        End With
        '
        ' Retornar comando
        Return cmd
        '
    End Function

#End Region

#Region "Comando de Consulta da Exclusão de Dados"

    ''' <summary>
    ''' Obter comando de exclusão de dados
    ''' </summary>
    ''' <param name="conexao">Conexão com o banco de dados</param>
    ''' <returns>DbCommand com comando de exclusão a executar</returns>
    ''' <remarks>Escopo local.</remarks>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdAutomacaoBomba As Integer, ByRef CdPessoaUsuaria As Integer) As Common.DbCommand
        '
        ' Obter comando de exclusão da tabela AutomacaoBomba
        Dim sql As String = AutomacaoBombaDALSQL._consultarSQLDelete
        ' Only the two key parameters are declared here. excluir assigns their values after this
        ' function returns.
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, conexao)
        '
        ' Definir parâmetros do comando
        '
        cmd.Parameters.Add("@Cd_AutomacaoBomba", SqlDbType.Int, 10, "Cd_AutomacaoBomba")
        ' The parameter names are underscored, so they must match the placeholders in
        ' _consultarSQLDelete.
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        '
        ' Retornar comando
        Return cmd
        '
    End Function

#End Region

#Region "Comando de Consulta Para Obter Check_Sum de Registo PAF"
    ''' <summary>
    ''' Builds the per-record checksum update from _selectUpDateCheckSumDeRegistroPAFSQL and
    ''' declares the two key parameters. atualizarCheckSumDeRegistroPAF fills them and runs the
    ''' command with ExecuteNonQuery.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        '
        ' Obter comando de atualização do CheckSum de registro da tabela AutomacaoBomba
        Dim sql As String = AutomacaoBombaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, conexao)
        '
        ' Definir parâmetros do comando
        '
        cmd.Parameters.Add("@Cd_AutomacaoBomba", SqlDbType.Int, 10, "Cd_AutomacaoBomba")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        '
        ' Retornar comando
        Return cmd
        '
    End Function
#End Region

#Region "Comando de Consulta para atualizar Check_Sum de Tabela PAF"
    ''' <summary>
    ''' Builds the table-level checksum update with no parameters. atualizarCheckSumDeTabelaPAF
    ''' executes it as returned.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        '
        ' Obter comando de atualização do CheckSum da tabela AutomacaoBomba
        Dim sql As String = AutomacaoBombaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, conexao)
        '
        ' Retornar comando
        Return cmd
        '
    End Function
#End Region


End Class
