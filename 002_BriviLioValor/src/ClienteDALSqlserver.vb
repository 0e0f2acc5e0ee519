' Reads and writes Cliente rows, and the Pessoa rows that share their key, on SQL Server through
' SqlClient. Every method takes a BancoDeDados, casts its Conexao to SqlConnection, gets SQL text
' from ClienteDALSQL (or from FuncionarioDALSQL and PessoaDALSQL for two Pessoa lookups), attaches
' parameters and runs the command; a SqlException raised while running is rethrown as an
' ExecuteSqlException. Query methods either hand back an open DbDataReader or reduce the first
' scalar to a Boolean or an Integer. Write methods fill a command whose typed parameters were
' declared in advance by the builder functions in the Comandos region. Across the class, a zero
' integer or an empty string means "not given": the parameter is either left off or written as
' NULL, and the client code is also written as the Pessoa code, so both rows carry the same
' number.
#Region "Imports"

Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

#End Region

''' <summary>
''' The class has no fields: each call builds its own command on the caller's connection, so nothing
''' is kept between calls, and the connection must already be open when a method runs. _obterPessoa,
''' _alterarPessoa, _excluirPessoa and _existePessoa are Public and can be called on the class
''' directly. The other methods are Private and are reached from outside only through IClienteDAL.
''' </summary>
Public Class ClienteDALSqlServer
    Implements IClienteDAL

#Region "Clientes"

    ''' <summary>
    ''' SubRotina que realiza pesquisa no Banco de Dados 
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados _
                          , Optional ByVal CdCliente As Integer = 0 _
                          , Optional ByVal CdPessoaUsuaria As Integer = 0 _
                          , Optional ByVal NmCliente As String = "" _
                          , Optional ByVal CdCgcCpf As String = "" _
                          , Optional ByVal CdTelefone As String = "" _
                        ) As System.Data.Common.DbDataReader _
    Implements IClienteDAL._consultar

        'Monta SQL
        Dim sql As String = ClienteDALSQL._consultarSQLSelect(CdCliente _
                                                            , CdPessoaUsuaria _
                                                            , NmCliente _
                                                            , CdCgcCpf _
                                                            , CdTelefone _
                                                             )

        ' The SQL builder and the parameter list below depend on the same five arguments, so they
        ' must agree. For CdCliente = 0 and NmCliente = "ANA", only @NmCliente is added. The cast
        ' to SqlConnection sits outside the Try, so a connection from another provider fails with
        ' an InvalidCastException that is not wrapped.
        Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlClient.SqlConnection))

        'Passando parâmetro
        If CdCliente <> Nothing Then
            ' Comparing an Integer with Nothing compares it with 0. Zero therefore means "no
            ' filter", and a client coded 0 can never be searched by code. CdCliente = 25 adds
            ' @CdCliente as an Int with the value 25.
            With cmd
                ' The parameter is added with a name and type but no size, and its value is then
                ' set by looking up the same name, so both strings must be spelled alike.
                .Parameters.Add("@CdCliente", SqlDbType.Int)
                .Parameters("@CdCliente").Value = CdCliente
            End With
        End If

        'Passando parâmetro
        If CdPessoaUsuaria <> Nothing Then
            ' The same zero rule applies to CdPessoaUsuaria, so here it is optional.
            ' _VerificarSeClientePodeReceberBrinde, by contrast, always sends it.
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        'Passando parâmetro
        If CdCgcCpf <> String.Empty Then
            ' Visual Basic string comparison treats Nothing as equal to "", so both Nothing and an
            ' empty string skip the parameter, while a lone space is still sent. Because no size
            ' is given, SqlClient takes the VarChar length from the value itself.
            With cmd
                .Parameters.Add("@CdCgcCpf", SqlDbType.VarChar)
                .Parameters("@CdCgcCpf").Value = CdCgcCpf
            End With
        End If

        'Passando parâmetro
        If NmCliente <> String.Empty Then
            ' The name is sent exactly as received, with no trimming and no wildcards added here,
            ' so any partial matching can only come from the SQL text the builder returns.
            With cmd
                .Parameters.Add("@NmCliente", SqlDbType.VarChar)
                .Parameters("@NmCliente").Value = NmCliente
            End With
        End If

        'Passando parâmetro
        If CdTelefone <> String.Empty Then
            ' The phone filter follows the same empty-string rule as the name and document
            ' filters. All filters are combined in the SQL builder's text, not in this method.
            With cmd
                .Parameters.Add("@CdTelefone", SqlDbType.VarChar)
                .Parameters("@CdTelefone").Value = CdTelefone
            End With
        End If

        'Executa
        Try
            ' ExecuteReader returns an open SqlDataReader typed as DbDataReader. The caller owns
            ' it and must close it. Until then the connection stays busy, and without multiple
            ' active result sets no other command can run on it.
            Return cmd.ExecuteReader
        Catch ex As SqlException
            ' A SqlException is replaced by an ExecuteSqlException. Its message is built by
            ' MergeSqlEParametro from this command and the error, and the original exception is
            ' passed as the second argument, so callers must catch ExecuteSqlException rather than
            ' SqlException. Any other exception, such as the InvalidOperationException from a
            ' closed connection, is thrown on without wrapping.
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            'Trata erro
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns an open reader for a CdPessoaUsuaria and a CdCliente. The SQL text is fixed because
    ''' it is built with no arguments, so, unlike in _consultar, the two codes only decide which
    ''' parameters exist on the command.
    ''' </summary>
    Private Function _consultarVinculoCliente(ByRef BDados As BancoDeDados,
                                              ByVal CdPessoaUsuaria As Integer,
                                              ByVal CdCliente As Integer) As System.Data.Common.DbDataReader _
    Implements IClienteDAL._consultarVinculoCliente

        'Monta SQL
        Dim sql As String = ClienteDALSQL._consultarVinculoCliente()

        'Cria comando
        Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlClient.SqlConnection))

        'Passando parâmetro
        If CdPessoaUsuaria <> Nothing Then
            ' The SQL text is the same whatever the codes are, so a zero CdPessoaUsuaria changes
            ' only the parameter list, not the query.
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        'Passando parâmetro
        If CdCliente <> Nothing Then
            ' The zero rule here is the same as for CdPessoaUsuaria: CdCliente = 0 adds no
            ' @CdCliente.
            With cmd
                .Parameters.Add("@CdCliente", SqlDbType.Int)
                .Parameters("@CdCliente").Value = CdCliente
            End With
        End If

        'Executa
        Try
            ' As in _consultar, the reader is still open when returned and belongs to the caller.
            Return cmd.ExecuteReader
        Catch ex As SqlException
            ' SQL errors are wrapped as in _consultar, so callers see an ExecuteSqlException.
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            'Trata erro
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns an open reader for the given CdCliente and CdPessoaUsuaria. The codes are passed
    ''' ByRef but are only read. The SQL builder receives both, and each is bound only when nonzero,
    ''' so the text and the parameter list come from the same two values.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer) As Data.Common.DbDataReader Implements IClienteDAL._obter

        'Monta SQL
        Dim sql As String = ClienteDALSQL._obterSQLSelect(CdCliente, CdPessoaUsuaria)

        'Cria comando
        Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlClient.SqlConnection))

        'Passando parâmetro
        If CdCliente <> Nothing Then
            ' CdCliente = 0 adds no parameter, matching what the builder was given.
            With cmd
                .Parameters.Add("@CdCliente", SqlDbType.Int)
                .Parameters("@CdCliente").Value = CdCliente
            End With
        End If

        'Passando parâmetro
        If CdPessoaUsuaria <> Nothing Then
            ' CdPessoaUsuaria follows the same zero rule.
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        'Executa
        Try
            ' The reader is returned open and the caller must close it.
            Return cmd.ExecuteReader
        Catch ex As SqlException
            ' A SqlException surfaces as an ExecuteSqlException; other exceptions pass through.
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            'Trata erro
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Writes a new Cliente row in three steps. _consultarComandoIncluir declares every parameter,
    ''' each one is then looked up by name and given a value from ClienteBO, and the insert runs
    ''' once. A name used here that the builder did not declare makes Parameters.Item throw before
    ''' the Try, so that error is not wrapped. A new column therefore needs a line both here and in
    ''' the builder.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ClienteBO As ClienteBO) Implements IClienteDAL._incluir

        'Cria comando
        Dim cmd As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        'Passando parâmetro
        With ClienteBO
            ' Three checks decide what becomes NULL in this block. IsDBNull is True only for
            ' DBNull.Value, so zero, False or Nothing is passed on as it is. "<> Nothing" turns a
            ' zero or default value into NULL. "IsNot Nothing" turns only a null reference into
            ' NULL and sends "" as an empty string. So CdCarCob = 0 is written as 0, while
            ' CdGrupoCliente = 0 is written as NULL.
            If Not IsDBNull(.CdCarCob) Then
                cmd.Parameters.Item("@Cd_CarCob").Value = .CdCarCob
            Else
                cmd.Parameters.Item("@Cd_CarCob").Value = Convert.DBNull
            End If
            ' A CdCliente of 0 is written as NULL. This method does not create the code; it stores
            ' whatever ClienteBO carries.
            If .CdCliente <> Nothing Then
                cmd.Parameters.Item("@Cd_Cliente").Value = .CdCliente
            Else
                cmd.Parameters.Item("@Cd_Cliente").Value = Convert.DBNull
            End If
            ' For this code and the next two, zero is the "none" marker and is stored as NULL, so
            ' 0 cannot be kept as a real value for any of them.
            If .CdCondPagCartaFrete <> Nothing Then
                cmd.Parameters.Item("@Cd_CondPagCartaFrete").Value = .CdCondPagCartaFrete
            Else
                cmd.Parameters.Item("@Cd_CondPagCartaFrete").Value = Convert.DBNull
            End If
            ' CdGrupoCliente = 0 becomes NULL, and any other value is written unchanged.
            If .CdGrupoCliente <> Nothing Then
                cmd.Parameters.Item("@Cd_GrupoCliente").Value = .CdGrupoCliente
            Else
                cmd.Parameters.Item("@Cd_GrupoCliente").Value = Convert.DBNull
            End If
            ' CdPag = 0 becomes NULL in the same way.
            If .CdPag <> Nothing Then
                cmd.Parameters.Item("@Cd_Pag").Value = .CdPag
            Else
                cmd.Parameters.Item("@Cd_Pag").Value = Convert.DBNull
            End If
            ' CdPessoaUsuaria follows the zero-to-NULL rule. It is the other code that _excluir
            ' and _obter take alongside CdCliente.
            If .CdPessoaUsuaria <> Nothing Then
                cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' Strings are checked with IsNot Nothing, so an empty DsEMail is stored as an empty
            ' string, not NULL. The builder sizes @Ds_EMail at 200, so SqlClient sends at most 200
            ' characters.
            If .DsEMail IsNot Nothing Then
                cmd.Parameters.Item("@Ds_EMail").Value = .DsEMail
            Else
                cmd.Parameters.Item("@Ds_EMail").Value = Convert.DBNull
            End If
            ' DsObservacaoNfFatura is sent with at most 250 characters, the size set in the
            ' builder, and only Nothing becomes NULL.
            If .DsObservacaoNfFatura IsNot Nothing Then
                cmd.Parameters.Item("@Ds_ObservacaoNfFatura").Value = .DsObservacaoNfFatura
            Else
                cmd.Parameters.Item("@Ds_ObservacaoNfFatura").Value = Convert.DBNull
            End If
            ' The Fl_ values are bound to Int parameters and checked only against DBNull.Value, so
            ' a flag of 0 is stored as 0, not NULL.
            If Not IsDBNull(.FlBloqAutCredito) Then
                cmd.Parameters.Item("@Fl_BloqAutCredito").Value = .FlBloqAutCredito
            Else
                cmd.Parameters.Item("@Fl_BloqAutCredito").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlCanCredito) Then
                cmd.Parameters.Item("@Fl_CanCredito").Value = .FlCanCredito
            Else
                cmd.Parameters.Item("@Fl_CanCredito").Value = Convert.DBNull
            End If
            ' FlCarCob1 to FlCarCob3 are copied one at a time, each with the DBNull-only check and
            ' an Int parameter.
            If Not IsDBNull(.FlCarCob1) Then
                cmd.Parameters.Item("@Fl_CarCob1").Value = .FlCarCob1
            Else
                cmd.Parameters.Item("@Fl_CarCob1").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlCarCob2) Then
                cmd.Parameters.Item("@Fl_CarCob2").Value = .FlCarCob2
            Else
                cmd.Parameters.Item("@Fl_CarCob2").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlCarCob3) Then
                cmd.Parameters.Item("@Fl_CarCob3").Value = .FlCarCob3
            Else
                cmd.Parameters.Item("@Fl_CarCob3").Value = Convert.DBNull
            End If
            ' FlChequeEmissao, FlChequeEmissaoPreDatado and FlChequeTerceiro use the same
            ' DBNull-only check and Int parameters.
            If Not IsDBNull(.FlChequeEmissao) Then
                cmd.Parameters.Item("@Fl_ChequeEmissao").Value = .FlChequeEmissao
            Else
                cmd.Parameters.Item("@Fl_ChequeEmissao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlChequeEmissaoPreDatado) Then
                cmd.Parameters.Item("@Fl_ChequeEmissaoPreDatado").Value = .FlChequeEmissaoPreDatado
            Else
                cmd.Parameters.Item("@Fl_ChequeEmissaoPreDatado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlChequeTerceiro) Then
                cmd.Parameters.Item("@Fl_ChequeTerceiro").Value = .FlChequeTerceiro
            Else
                cmd.Parameters.Item("@Fl_ChequeTerceiro").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlCupomAssinado) Then
                cmd.Parameters.Item("@Fl_CupomAssinado").Value = .FlCupomAssinado
            Else
                cmd.Parameters.Item("@Fl_CupomAssinado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlDigCampoExtraCF) Then
                cmd.Parameters.Item("@Fl_DigCampoExtraCF").Value = .FlDigCampoExtraCF
            Else
                cmd.Parameters.Item("@Fl_DigCampoExtraCF").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlProAdmCobranca) Then
                cmd.Parameters.Item("@Fl_ProAdmCobranca").Value = .FlProAdmCobranca
            Else
                cmd.Parameters.Item("@Fl_ProAdmCobranca").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlSempreConsultarCheque) Then
                cmd.Parameters.Item("@Fl_SempreConsultarCheque").Value = .FlSempreConsultarCheque
            Else
                cmd.Parameters.Item("@Fl_SempreConsultarCheque").Value = Convert.DBNull
            End If
            ' The Ic_ values in this group go into Bit parameters and are checked only against
            ' DBNull.Value, so False is written as False, not NULL.
            If Not IsDBNull(.IcDestacarIcmsST) Then
                cmd.Parameters.Item("@Ic_DestacarIcmsST").Value = .IcDestacarIcmsST
            Else
                cmd.Parameters.Item("@Ic_DestacarIcmsST").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcExigirHodometroNaVenda) Then
                cmd.Parameters.Item("@Ic_ExigirHodometroNaVenda").Value = .IcExigirHodometroNaVenda
            Else
                cmd.Parameters.Item("@Ic_ExigirHodometroNaVenda").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcExigirRequisicaoNaVenda) Then
                cmd.Parameters.Item("@Ic_ExigirRequisicaoNaVenda").Value = .IcExigirRequisicaoNaVenda
            Else
                cmd.Parameters.Item("@Ic_ExigirRequisicaoNaVenda").Value = Convert.DBNull
            End If
            ' IcMascaraCampoExtraCF is bound as VarChar 50 rather than Bit, so it is checked like
            ' the other strings, with IsNot Nothing.
            If .IcMascaraCampoExtraCF IsNot Nothing Then
                cmd.Parameters.Item("@Ic_MascaraCampoExtraCF").Value = .IcMascaraCampoExtraCF
            Else
                cmd.Parameters.Item("@Ic_MascaraCampoExtraCF").Value = Convert.DBNull
            End If
            ' The builder declares @Ic_PermitidoCartaFrete as an Int, unlike the Bit parameters
            ' around it, so its value goes into an integer parameter.
            If Not IsDBNull(.IcPermitidoCartaFrete) Then
                cmd.Parameters.Item("@Ic_PermitidoCartaFrete").Value = .IcPermitidoCartaFrete
            Else
                cmd.Parameters.Item("@Ic_PermitidoCartaFrete").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcPermitidoNegociarPrecoCartaFrete) Then
                cmd.Parameters.Item("@Ic_PermitidoNegociarPrecoCartaFrete").Value = .IcPermitidoNegociarPrecoCartaFrete
            Else
                cmd.Parameters.Item("@Ic_PermitidoNegociarPrecoCartaFrete").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcPermitidoNegociarPrecoVendaAcertada) Then
                cmd.Parameters.Item("@Ic_PermitidoNegociarPrecoVendaAcertada").Value = .IcPermitidoNegociarPrecoVendaAcertada
            Else
                cmd.Parameters.Item("@Ic_PermitidoNegociarPrecoVendaAcertada").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcPermitidoVale) Then
                cmd.Parameters.Item("@Ic_PermitidoVale").Value = .IcPermitidoVale
            Else
                cmd.Parameters.Item("@Ic_PermitidoVale").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcRestringirVeiculo) Then
                cmd.Parameters.Item("@Ic_RestringirVeiculo").Value = .IcRestringirVeiculo
            Else
                cmd.Parameters.Item("@Ic_RestringirVeiculo").Value = Convert.DBNull
            End If
            ' IcSincronizado for the Cliente row comes from ClienteBO here, whereas the Pessoa
            ' insert writes its own @Ic_Sincronizado from the PessoaBO copy.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters.Item("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            ' Both e-mail name fields are VarChar 200. An empty string is kept as empty, and only
            ' Nothing becomes NULL.
            If .NmEMailAtualizacao IsNot Nothing Then
                cmd.Parameters.Item("@Nm_EMailAtualizacao").Value = .NmEMailAtualizacao
            Else
                cmd.Parameters.Item("@Nm_EMailAtualizacao").Value = Convert.DBNull
            End If
            If .NmEMailContasPagar IsNot Nothing Then
                cmd.Parameters.Item("@Nm_EMailContasPagar").Value = .NmEMailContasPagar
            Else
                cmd.Parameters.Item("@Nm_EMailContasPagar").Value = Convert.DBNull
            End If
            ' NmInfFreAba is limited to 150 characters by the builder's size, and longer text is
            ' cut to that length when sent.
            If .NmInfFreAba IsNot Nothing Then
                cmd.Parameters.Item("@Nm_InfFreAba").Value = .NmInfFreAba
            Else
                cmd.Parameters.Item("@Nm_InfFreAba").Value = Convert.DBNull
            End If
            ' NmObservacao is a short VarChar 30, separate from DsObservacao, which the builder
            ' sizes at 8000.
            If .NmObservacao IsNot Nothing Then
                cmd.Parameters.Item("@Nm_Observacao").Value = .NmObservacao
            Else
                cmd.Parameters.Item("@Nm_Observacao").Value = Convert.DBNull
            End If
            ' The nine reference names (RefBan, RefCom and RefPes, slots 1 to 3) are each VarChar
            ' 45 and are copied slot by slot. Their Tl_ counterparts further down are VarChar 13.
            If .NmRefBan1 IsNot Nothing Then
                cmd.Parameters.Item("@Nm_RefBan1").Value = .NmRefBan1
            Else
                cmd.Parameters.Item("@Nm_RefBan1").Value = Convert.DBNull
            End If
            If .NmRefBan2 IsNot Nothing Then
                cmd.Parameters.Item("@Nm_RefBan2").Value = .NmRefBan2
            Else
                cmd.Parameters.Item("@Nm_RefBan2").Value = Convert.DBNull
            End If
            If .NmRefBan3 IsNot Nothing Then
                cmd.Parameters.Item("@Nm_RefBan3").Value = .NmRefBan3
            Else
                cmd.Parameters.Item("@Nm_RefBan3").Value = Convert.DBNull
            End If
            If .NmRefCom1 IsNot Nothing Then
                cmd.Parameters.Item("@Nm_RefCom1").Value = .NmRefCom1
            Else
                cmd.Parameters.Item("@Nm_RefCom1").Value = Convert.DBNull
            End If
            If .NmRefCom2 IsNot Nothing Then
                cmd.Parameters.Item("@Nm_RefCom2").Value = .NmRefCom2
            Else
                cmd.Parameters.Item("@Nm_RefCom2").Value = Convert.DBNull
            End If
            If .NmRefCom3 IsNot Nothing Then
                cmd.Parameters.Item("@Nm_RefCom3").Value = .NmRefCom3
            Else
                cmd.Parameters.Item("@Nm_RefCom3").Value = Convert.DBNull
            End If
            If .NmRefPes1 IsNot Nothing Then
                cmd.Parameters.Item("@Nm_RefPes1").Value = .NmRefPes1
            Else
                cmd.Parameters.Item("@Nm_RefPes1").Value = Convert.DBNull
            End If
            If .NmRefPes2 IsNot Nothing Then
                cmd.Parameters.Item("@Nm_RefPes2").Value = .NmRefPes2
            Else
                cmd.Parameters.Item("@Nm_RefPes2").Value = Convert.DBNull
            End If
            If .NmRefPes3 IsNot Nothing Then
                cmd.Parameters.Item("@Nm_RefPes3").Value = .NmRefPes3
            Else
                cmd.Parameters.Item("@Nm_RefPes3").Value = Convert.DBNull
            End If
            ' The No_ values go to Int parameters with the DBNull-only check, so 0 is a value that
            ' can be stored for each of them.
            If Not IsDBNull(.NoConcederBrinde) Then
                cmd.Parameters.Item("@No_ConcederBrinde").Value = .NoConcederBrinde
            Else
                cmd.Parameters.Item("@No_ConcederBrinde").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoLayOutArqImpCartoes) Then
                cmd.Parameters.Item("@No_LayOutArqImpCartoes").Value = .NoLayOutArqImpCartoes
            Else
                cmd.Parameters.Item("@No_LayOutArqImpCartoes").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoModoRelacionarCupomNfe) Then
                cmd.Parameters.Item("@No_ModoRelacionarCupomNfe").Value = .NoModoRelacionarCupomNfe
            Else
                cmd.Parameters.Item("@No_ModoRelacionarCupomNfe").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoQuandoConsiderarCondEspecialPreco) Then
                cmd.Parameters.Item("@No_QuandoConsiderarCondEspecialPreco").Value = .NoQuandoConsiderarCondEspecialPreco
            Else
                cmd.Parameters.Item("@No_QuandoConsiderarCondEspecialPreco").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoRestricaoDeVenda) Then
                cmd.Parameters.Item("@No_RestricaoDeVenda").Value = .NoRestricaoDeVenda
            Else
                cmd.Parameters.Item("@No_RestricaoDeVenda").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoSituacaoCredito) Then
                cmd.Parameters.Item("@No_SituacaoCredito").Value = .NoSituacaoCredito
            Else
                cmd.Parameters.Item("@No_SituacaoCredito").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoEnvioNF) Then
                cmd.Parameters.Item("@No_TipoEnvioNF").Value = .NoTipoEnvioNF
            Else
                cmd.Parameters.Item("@No_TipoEnvioNF").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoPagamento) Then
                cmd.Parameters.Item("@No_TipoPagamento").Value = .NoTipoPagamento
            Else
                cmd.Parameters.Item("@No_TipoPagamento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoPesoCalculoFrete) Then
                cmd.Parameters.Item("@No_TipoPesoCalculoFrete").Value = .NoTipoPesoCalculoFrete
            Else
                cmd.Parameters.Item("@No_TipoPesoCalculoFrete").Value = Convert.DBNull
            End If
            ' TeLblCampoExtraCF is limited to 20 characters.
            If .TeLblCampoExtraCF IsNot Nothing Then
                cmd.Parameters.Item("@Te_LblCampoExtraCF").Value = .TeLblCampoExtraCF
            Else
                cmd.Parameters.Item("@Te_LblCampoExtraCF").Value = Convert.DBNull
            End If
            ' This parameter is spelled @TL_RefBan1, with a capital L, in both fill blocks and
            ' both builders, while the others use Tl_. Keep each spelling identical in all four
            ' places.
            If .TLRefBan1 IsNot Nothing Then
                cmd.Parameters.Item("@TL_RefBan1").Value = .TLRefBan1
            Else
                cmd.Parameters.Item("@TL_RefBan1").Value = Convert.DBNull
            End If
            If .TlRefBan2 IsNot Nothing Then
                cmd.Parameters.Item("@Tl_RefBan2").Value = .TlRefBan2
            Else
                cmd.Parameters.Item("@Tl_RefBan2").Value = Convert.DBNull
            End If
            If .TlRefBan3 IsNot Nothing Then
                cmd.Parameters.Item("@Tl_RefBan3").Value = .TlRefBan3
            Else
                cmd.Parameters.Item("@Tl_RefBan3").Value = Convert.DBNull
            End If
            If .TlRefCom1 IsNot Nothing Then
                cmd.Parameters.Item("@Tl_RefCom1").Value = .TlRefCom1
            Else
                cmd.Parameters.Item("@Tl_RefCom1").Value = Convert.DBNull
            End If
            If .TlRefCom2 IsNot Nothing Then
                cmd.Parameters.Item("@Tl_RefCom2").Value = .TlRefCom2
            Else
                cmd.Parameters.Item("@Tl_RefCom2").Value = Convert.DBNull
            End If
            If .TlRefCom3 IsNot Nothing Then
                cmd.Parameters.Item("@Tl_RefCom3").Value = .TlRefCom3
            Else
                cmd.Parameters.Item("@Tl_RefCom3").Value = Convert.DBNull
            End If
            If .TlRefPes1 IsNot Nothing Then
                cmd.Parameters.Item("@Tl_RefPes1").Value = .TlRefPes1
            Else
                cmd.Parameters.Item("@Tl_RefPes1").Value = Convert.DBNull
            End If
            If .TlRefPes2 IsNot Nothing Then
                cmd.Parameters.Item("@Tl_RefPes2").Value = .TlRefPes2
            Else
                cmd.Parameters.Item("@Tl_RefPes2").Value = Convert.DBNull
            End If
            If .TlRefPes3 IsNot Nothing Then
                cmd.Parameters.Item("@Tl_RefPes3").Value = .TlRefPes3
            Else
                cmd.Parameters.Item("@Tl_RefPes3").Value = Convert.DBNull
            End If
            ' Tx_AcrPag and Tx_DesPag go to Decimal parameters with the DBNull-only check, so a
            ' rate of 0 is stored as 0.
            If Not IsDBNull(.TxAcrPag) Then
                cmd.Parameters.Item("@Tx_AcrPag").Value = .TxAcrPag
            Else
                cmd.Parameters.Item("@Tx_AcrPag").Value = Convert.DBNull
            End If
            If Not IsDBNull(.TxDesPag) Then
                cmd.Parameters.Item("@Tx_DesPag").Value = .TxDesPag
            Else
                cmd.Parameters.Item("@Tx_DesPag").Value = Convert.DBNull
            End If
            ' VlLimite and VlSalario are Decimal, and a limit of zero is stored as 0 here.
            ' _alterarCreditoDoCliente, by contrast, uses -1 to mean the limit is left out.
            If Not IsDBNull(.VlLimite) Then
                cmd.Parameters.Item("@Vl_Limite").Value = .VlLimite
            Else
                cmd.Parameters.Item("@Vl_Limite").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlSalario) Then
                cmd.Parameters.Item("@Vl_Salario").Value = .VlSalario
            Else
                cmd.Parameters.Item("@Vl_Salario").Value = Convert.DBNull
            End If
            ' DsObservacao may run to 8000 characters, the largest size declared in the builder.
            If .DsObservacao IsNot Nothing Then
                cmd.Parameters.Item("@Ds_Observacao").Value = .DsObservacao
            Else
                cmd.Parameters.Item("@Ds_Observacao").Value = Convert.DBNull
            End If
            ' NmApelidoPortalCliente is limited to 10 characters; longer text is cut to that
            ' length when sent.
            If .NmApelidoPortalCliente IsNot Nothing Then
                cmd.Parameters.Item("@Nm_ApelidoPortalCliente").Value = .NmApelidoPortalCliente
            Else
                cmd.Parameters.Item("@Nm_ApelidoPortalCliente").Value = Convert.DBNull
            End If
            ' IcMostrarLimiteDisponivelNaNfce is another Bit value with the DBNull-only check.
            If Not IsDBNull(.IcMostrarLimiteDisponivelNaNfce) Then
                cmd.Parameters.Item("@Ic_MostrarLimiteDisponivelNaNfce").Value = .IcMostrarLimiteDisponivelNaNfce
            Else
                cmd.Parameters.Item("@Ic_MostrarLimiteDisponivelNaNfce").Value = Convert.DBNull
            End If

            ' IcGerarBoletoNoFaturamento is also declared last in both builders. Lookups are by
            ' name, so position does not matter, but the name must exist in the builder.
            If Not IsDBNull(.IcGerarBoletoNoFaturamento) Then
                cmd.Parameters.Item("@Ic_GerarBoletoNoFaturamento").Value = .IcGerarBoletoNoFaturamento
            Else
                cmd.Parameters.Item("@Ic_GerarBoletoNoFaturamento").Value = Convert.DBNull
            End If
        End With

        'Executa
        Try
            ' The affected-row count from ExecuteNonQuery is discarded, so the method reports only
            ' errors, never how many rows were written.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            'Trata erro
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Updates a Cliente row with the same field-by-field mapping as _incluir, but on the command
    ''' from _consultarComandoAtualizar. Both fill blocks and both builders list the same
    ''' parameters, so a column change has to be made in all four places.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ClienteBO As ClienteBO) Implements IClienteDAL._alterar

        'Cria comando
        Dim cmd As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        'Passando parâmetro
        With ClienteBO
            ' The null checks are the same three as in _incluir: DBNull-only for CdCarCob,
            ' zero-to-NULL for the codes below, and null-reference-to-NULL for strings.
            If Not IsDBNull(.CdCarCob) Then
                cmd.Parameters.Item("@Cd_CarCob").Value = .CdCarCob
            Else
                cmd.Parameters.Item("@Cd_CarCob").Value = Convert.DBNull
            End If
            ' As on insert, CdCliente = 0 is sent as NULL.
            If .CdCliente <> Nothing Then
                cmd.Parameters.Item("@Cd_Cliente").Value = .CdCliente
            Else
                cmd.Parameters.Item("@Cd_Cliente").Value = Convert.DBNull
            End If
            If .CdCondPagCartaFrete <> Nothing Then
                cmd.Parameters.Item("@Cd_CondPagCartaFrete").Value = .CdCondPagCartaFrete
            Else
                cmd.Parameters.Item("@Cd_CondPagCartaFrete").Value = Convert.DBNull
            End If
            If .CdGrupoCliente <> Nothing Then
                cmd.Parameters.Item("@Cd_GrupoCliente").Value = .CdGrupoCliente
            Else
                cmd.Parameters.Item("@Cd_GrupoCliente").Value = Convert.DBNull
            End If
            If .CdPag <> Nothing Then
                cmd.Parameters.Item("@Cd_Pag").Value = .CdPag
            Else
                cmd.Parameters.Item("@Cd_Pag").Value = Convert.DBNull
            End If
            ' CdPessoaUsuaria = 0 is likewise sent as NULL on update.
            If .CdPessoaUsuaria <> Nothing Then
                cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' An empty DsEMail is written as an empty string and replaces the stored value; only
            ' Nothing writes NULL.
            If .DsEMail IsNot Nothing Then
                cmd.Parameters.Item("@Ds_EMail").Value = .DsEMail
            Else
                cmd.Parameters.Item("@Ds_EMail").Value = Convert.DBNull
            End If
            If .DsObservacaoNfFatura IsNot Nothing Then
                cmd.Parameters.Item("@Ds_ObservacaoNfFatura").Value = .DsObservacaoNfFatura
            Else
                cmd.Parameters.Item("@Ds_ObservacaoNfFatura").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlBloqAutCredito) Then
                cmd.Parameters.Item("@Fl_BloqAutCredito").Value = .FlBloqAutCredito
            Else
                cmd.Parameters.Item("@Fl_BloqAutCredito").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlCanCredito) Then
                cmd.Parameters.Item("@Fl_CanCredito").Value = .FlCanCredito
            Else
                cmd.Parameters.Item("@Fl_CanCredito").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlCarCob1) Then
                cmd.Parameters.Item("@Fl_CarCob1").Value = .FlCarCob1
            Else
                cmd.Parameters.Item("@Fl_CarCob1").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlCarCob2) Then
                cmd.Parameters.Item("@Fl_CarCob2").Value = .FlCarCob2
            Else
                cmd.Parameters.Item("@Fl_CarCob2").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlCarCob3) Then
                cmd.Parameters.Item("@Fl_CarCob3").Value = .FlCarCob3
            Else
                cmd.Parameters.Item("@Fl_CarCob3").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlChequeEmissao) Then
                cmd.Parameters.Item("@Fl_ChequeEmissao").Value = .FlChequeEmissao
            Else
                cmd.Parameters.Item("@Fl_ChequeEmissao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlChequeEmissaoPreDatado) Then
                cmd.Parameters.Item("@Fl_ChequeEmissaoPreDatado").Value = .FlChequeEmissaoPreDatado
            Else
                cmd.Parameters.Item("@Fl_ChequeEmissaoPreDatado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlChequeTerceiro) Then
                cmd.Parameters.Item("@Fl_ChequeTerceiro").Value = .FlChequeTerceiro
            Else
                cmd.Parameters.Item("@Fl_ChequeTerceiro").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlCupomAssinado) Then
                cmd.Parameters.Item("@Fl_CupomAssinado").Value = .FlCupomAssinado
            Else
                cmd.Parameters.Item("@Fl_CupomAssinado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlDigCampoExtraCF) Then
                cmd.Parameters.Item("@Fl_DigCampoExtraCF").Value = .FlDigCampoExtraCF
            Else
                cmd.Parameters.Item("@Fl_DigCampoExtraCF").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlProAdmCobranca) Then
                cmd.Parameters.Item("@Fl_ProAdmCobranca").Value = .FlProAdmCobranca
            Else
                cmd.Parameters.Item("@Fl_ProAdmCobranca").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlSempreConsultarCheque) Then
                cmd.Parameters.Item("@Fl_SempreConsultarCheque").Value = .FlSempreConsultarCheque
            Else
                cmd.Parameters.Item("@Fl_SempreConsultarCheque").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcDestacarIcmsST) Then
                cmd.Parameters.Item("@Ic_DestacarIcmsST").Value = .IcDestacarIcmsST
            Else
                cmd.Parameters.Item("@Ic_DestacarIcmsST").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcExigirHodometroNaVenda) Then
                cmd.Parameters.Item("@Ic_ExigirHodometroNaVenda").Value = .IcExigirHodometroNaVenda
            Else
                cmd.Parameters.Item("@Ic_ExigirHodometroNaVenda").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcExigirRequisicaoNaVenda) Then
                cmd.Parameters.Item("@Ic_ExigirRequisicaoNaVenda").Value = .IcExigirRequisicaoNaVenda
            Else
                cmd.Parameters.Item("@Ic_ExigirRequisicaoNaVenda").Value = Convert.DBNull
            End If
            ' As on insert, the mask value is a string and is checked with IsNot Nothing.
            If .IcMascaraCampoExtraCF IsNot Nothing Then
                cmd.Parameters.Item("@Ic_MascaraCampoExtraCF").Value = .IcMascaraCampoExtraCF
            Else
                cmd.Parameters.Item("@Ic_MascaraCampoExtraCF").Value = Convert.DBNull
            End If
            ' The value goes to the Int parameter @Ic_PermitidoCartaFrete, as on insert.
            If Not IsDBNull(.IcPermitidoCartaFrete) Then
                cmd.Parameters.Item("@Ic_PermitidoCartaFrete").Value = .IcPermitidoCartaFrete
            Else
                cmd.Parameters.Item("@Ic_PermitidoCartaFrete").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcPermitidoNegociarPrecoCartaFrete) Then
                cmd.Parameters.Item("@Ic_PermitidoNegociarPrecoCartaFrete").Value = .IcPermitidoNegociarPrecoCartaFrete
            Else
                cmd.Parameters.Item("@Ic_PermitidoNegociarPrecoCartaFrete").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcPermitidoNegociarPrecoVendaAcertada) Then
                cmd.Parameters.Item("@Ic_PermitidoNegociarPrecoVendaAcertada").Value = .IcPermitidoNegociarPrecoVendaAcertada
            Else
                cmd.Parameters.Item("@Ic_PermitidoNegociarPrecoVendaAcertada").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcPermitidoVale) Then
                cmd.Parameters.Item("@Ic_PermitidoVale").Value = .IcPermitidoVale
            Else
                cmd.Parameters.Item("@Ic_PermitidoVale").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcRestringirVeiculo) Then
                cmd.Parameters.Item("@Ic_RestringirVeiculo").Value = .IcRestringirVeiculo
            Else
                cmd.Parameters.Item("@Ic_RestringirVeiculo").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters.Item("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NmEMailAtualizacao IsNot Nothing Then
                cmd.Parameters.Item("@Nm_EMailAtualizacao").Value = .NmEMailAtualizacao
            Else
                cmd.Parameters.Item("@Nm_EMailAtualizacao").Value = Convert.DBNull
            End If
            If .NmEMailContasPagar IsNot Nothing Then
                cmd.Parameters.Item("@Nm_EMailContasPagar").Value = .NmEMailContasPagar
            Else
                cmd.Parameters.Item("@Nm_EMailContasPagar").Value = Convert.DBNull
            End If
            If .NmInfFreAba IsNot Nothing Then
                cmd.Parameters.Item("@Nm_InfFreAba").Value = .NmInfFreAba
            Else
                cmd.Parameters.Item("@Nm_InfFreAba").Value = Convert.DBNull
            End If
            If .NmObservacao IsNot Nothing Then
                cmd.Parameters.Item("@Nm_Observacao").Value = .NmObservacao
            Else
                cmd.Parameters.Item("@Nm_Observacao").Value = Convert.DBNull
            End If
            If .NmRefBan1 IsNot Nothing Then
                cmd.Parameters.Item("@Nm_RefBan1").Value = .NmRefBan1
            Else
                cmd.Parameters.Item("@Nm_RefBan1").Value = Convert.DBNull
            End If
            If .NmRefBan2 IsNot Nothing Then
                cmd.Parameters.Item("@Nm_RefBan2").Value = .NmRefBan2
            Else
                cmd.Parameters.Item("@Nm_RefBan2").Value = Convert.DBNull
            End If
            If .NmRefBan3 IsNot Nothing Then
                cmd.Parameters.Item("@Nm_RefBan3").Value = .NmRefBan3
            Else
                cmd.Parameters.Item("@Nm_RefBan3").Value = Convert.DBNull
            End If
            If .NmRefCom1 IsNot Nothing Then
                cmd.Parameters.Item("@Nm_RefCom1").Value = .NmRefCom1
            Else
                cmd.Parameters.Item("@Nm_RefCom1").Value = Convert.DBNull
            End If
            If .NmRefCom2 IsNot Nothing Then
                cmd.Parameters.Item("@Nm_RefCom2").Value = .NmRefCom2
            Else
                cmd.Parameters.Item("@Nm_RefCom2").Value = Convert.DBNull
            End If
            If .NmRefCom3 IsNot Nothing Then
                cmd.Parameters.Item("@Nm_RefCom3").Value = .NmRefCom3
            Else
                cmd.Parameters.Item("@Nm_RefCom3").Value = Convert.DBNull
            End If
            If .NmRefPes1 IsNot Nothing Then
                cmd.Parameters.Item("@Nm_RefPes1").Value = .NmRefPes1
            Else
                cmd.Parameters.Item("@Nm_RefPes1").Value = Convert.DBNull
            End If
            If .NmRefPes2 IsNot Nothing Then
                cmd.Parameters.Item("@Nm_RefPes2").Value = .NmRefPes2
            Else
                cmd.Parameters.Item("@Nm_RefPes2").Value = Convert.DBNull
            End If
            If .NmRefPes3 IsNot Nothing Then
                cmd.Parameters.Item("@Nm_RefPes3").Value = .NmRefPes3
            Else
                cmd.Parameters.Item("@Nm_RefPes3").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoConcederBrinde) Then
                cmd.Parameters.Item("@No_ConcederBrinde").Value = .NoConcederBrinde
            Else
                cmd.Parameters.Item("@No_ConcederBrinde").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoLayOutArqImpCartoes) Then
                cmd.Parameters.Item("@No_LayOutArqImpCartoes").Value = .NoLayOutArqImpCartoes
            Else
                cmd.Parameters.Item("@No_LayOutArqImpCartoes").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoModoRelacionarCupomNfe) Then
                cmd.Parameters.Item("@No_ModoRelacionarCupomNfe").Value = .NoModoRelacionarCupomNfe
            Else
                cmd.Parameters.Item("@No_ModoRelacionarCupomNfe").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoQuandoConsiderarCondEspecialPreco) Then
                cmd.Parameters.Item("@No_QuandoConsiderarCondEspecialPreco").Value = .NoQuandoConsiderarCondEspecialPreco
            Else
                cmd.Parameters.Item("@No_QuandoConsiderarCondEspecialPreco").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoRestricaoDeVenda) Then
                cmd.Parameters.Item("@No_RestricaoDeVenda").Value = .NoRestricaoDeVenda
            Else
                cmd.Parameters.Item("@No_RestricaoDeVenda").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoSituacaoCredito) Then
                cmd.Parameters.Item("@No_SituacaoCredito").Value = .NoSituacaoCredito
            Else
                cmd.Parameters.Item("@No_SituacaoCredito").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoEnvioNF) Then
                cmd.Parameters.Item("@No_TipoEnvioNF").Value = .NoTipoEnvioNF
            Else
                cmd.Parameters.Item("@No_TipoEnvioNF").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoPagamento) Then
                cmd.Parameters.Item("@No_TipoPagamento").Value = .NoTipoPagamento
            Else
                cmd.Parameters.Item("@No_TipoPagamento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoPesoCalculoFrete) Then
                cmd.Parameters.Item("@No_TipoPesoCalculoFrete").Value = .NoTipoPesoCalculoFrete
            Else
                cmd.Parameters.Item("@No_TipoPesoCalculoFrete").Value = Convert.DBNull
            End If
            If .TeLblCampoExtraCF IsNot Nothing Then
                cmd.Parameters.Item("@Te_LblCampoExtraCF").Value = .TeLblCampoExtraCF
            Else
                cmd.Parameters.Item("@Te_LblCampoExtraCF").Value = Convert.DBNull
            End If
            ' The mixed-case name @TL_RefBan1 is the same as on insert.
            If .TLRefBan1 IsNot Nothing Then
                cmd.Parameters.Item("@TL_RefBan1").Value = .TLRefBan1
            Else
                cmd.Parameters.Item("@TL_RefBan1").Value = Convert.DBNull
            End If
            If .TlRefBan2 IsNot Nothing Then
                cmd.Parameters.Item("@Tl_RefBan2").Value = .TlRefBan2
            Else
                cmd.Parameters.Item("@Tl_RefBan2").Value = Convert.DBNull
            End If
            If .TlRefBan3 IsNot Nothing Then
                cmd.Parameters.Item("@Tl_RefBan3").Value = .TlRefBan3
            Else
                cmd.Parameters.Item("@Tl_RefBan3").Value = Convert.DBNull
            End If
            If .TlRefCom1 IsNot Nothing Then
                cmd.Parameters.Item("@Tl_RefCom1").Value = .TlRefCom1
            Else
                cmd.Parameters.Item("@Tl_RefCom1").Value = Convert.DBNull
            End If
            If .TlRefCom2 IsNot Nothing Then
                cmd.Parameters.Item("@Tl_RefCom2").Value = .TlRefCom2
            Else
                cmd.Parameters.Item("@Tl_RefCom2").Value = Convert.DBNull
            End If
            If .TlRefCom3 IsNot Nothing Then
                cmd.Parameters.Item("@Tl_RefCom3").Value = .TlRefCom3
            Else
                cmd.Parameters.Item("@Tl_RefCom3").Value = Convert.DBNull
            End If
            If .TlRefPes1 IsNot Nothing Then
                cmd.Parameters.Item("@Tl_RefPes1").Value = .TlRefPes1
            Else
                cmd.Parameters.Item("@Tl_RefPes1").Value = Convert.DBNull
            End If
            If .TlRefPes2 IsNot Nothing Then
                cmd.Parameters.Item("@Tl_RefPes2").Value = .TlRefPes2
            Else
                cmd.Parameters.Item("@Tl_RefPes2").Value = Convert.DBNull
            End If
            If .TlRefPes3 IsNot Nothing Then
                cmd.Parameters.Item("@Tl_RefPes3").Value = .TlRefPes3
            Else
                cmd.Parameters.Item("@Tl_RefPes3").Value = Convert.DBNull
            End If
            If Not IsDBNull(.TxAcrPag) Then
                cmd.Parameters.Item("@Tx_AcrPag").Value = .TxAcrPag
            Else
                cmd.Parameters.Item("@Tx_AcrPag").Value = Convert.DBNull
            End If
            If Not IsDBNull(.TxDesPag) Then
                cmd.Parameters.Item("@Tx_DesPag").Value = .TxDesPag
            Else
                cmd.Parameters.Item("@Tx_DesPag").Value = Convert.DBNull
            End If
            ' A VlLimite of zero overwrites the stored limit with 0; only a DBNull value writes
            ' NULL.
            If Not IsDBNull(.VlLimite) Then
                cmd.Parameters.Item("@Vl_Limite").Value = .VlLimite
            Else
                cmd.Parameters.Item("@Vl_Limite").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlSalario) Then
                cmd.Parameters.Item("@Vl_Salario").Value = .VlSalario
            Else
                cmd.Parameters.Item("@Vl_Salario").Value = Convert.DBNull
            End If
            If .DsObservacao IsNot Nothing Then
                cmd.Parameters.Item("@Ds_Observacao").Value = .DsObservacao
            Else
                cmd.Parameters.Item("@Ds_Observacao").Value = Convert.DBNull
            End If
            If .NmApelidoPortalCliente IsNot Nothing Then
                cmd.Parameters.Item("@Nm_ApelidoPortalCliente").Value = .NmApelidoPortalCliente
            Else
                cmd.Parameters.Item("@Nm_ApelidoPortalCliente").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcMostrarLimiteDisponivelNaNfce) Then
                cmd.Parameters.Item("@Ic_MostrarLimiteDisponivelNaNfce").Value = .IcMostrarLimiteDisponivelNaNfce
            Else
                cmd.Parameters.Item("@Ic_MostrarLimiteDisponivelNaNfce").Value = Convert.DBNull
            End If

            ' This is the last assignment and matches the last parameter that
            ' _consultarComandoAtualizar declares.
            If Not IsDBNull(.IcGerarBoletoNoFaturamento) Then
                cmd.Parameters.Item("@Ic_GerarBoletoNoFaturamento").Value = .IcGerarBoletoNoFaturamento
            Else
                cmd.Parameters.Item("@Ic_GerarBoletoNoFaturamento").Value = Convert.DBNull
            End If
        End With

        'Executa
        Try
            ' The row count is ignored, so an update that changes no row finishes without error.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            'Trata erro
            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' Deletes the Cliente row for the two codes. Unlike insert and update, both codes are assigned
    ''' exactly as given, zero included, with no NULL substitution. The SQL text comes from
    ''' _consultarSQLDelete, which takes no arguments.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer) Implements IClienteDAL._excluir

        'Cria comando
        Dim cmd As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdCliente, CdPessoaUsuaria)

        'Passando parâmetro
        cmd.Parameters.Item("@Cd_Cliente").Value = CdCliente
        ' The names use underscores (@Cd_PessoaUsuaria), as declared in _consultarComandoExcluir,
        ' not the @CdPessoaUsuaria form used by the query methods.
        cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        'Executa
        Try
            ' As with the other writes, a delete that removes no row raises no error.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            'Trata erro
            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' Reports whether a row exists by reading the first value that the builder's SELECT returns.
    ''' The two codes shape the SQL text and, when nonzero, the parameters.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IClienteDAL._existe

        'Monta SQL
        Dim sql As String = ClienteDALSQL._existeSQLSelect(CdCliente, CdPessoaUsuaria)

        'Cria comando
        Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlClient.SqlConnection))
        ' Holds the scalar as text, because the test below looks only at whether that text is
        ' empty.
        Dim result As String

        'Passando parâmetro
        If CdCliente <> Nothing Then
            With cmd
                .Parameters.Add("@CdCliente", SqlDbType.Int)
                .Parameters("@CdCliente").Value = CdCliente
            End With
        End If

        'Passando parâmetro
        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        'Executa
        Try
            ' ExecuteScalar returns the first column of the first row, or Nothing when there is no
            ' row, and CStr(Nothing) is "", so no row yields False. A first value of 1 becomes "1"
            ' and yields True, while a first value that is an empty string also yields False.
            result = CStr(cmd.ExecuteScalar)
            If result <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            'Trata erro
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns one Integer from the fixed identifier query, which takes no parameters.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IClienteDAL._consultarIdentificador

        'Monta SQL
        Dim sql As String = ClienteDALSQL._consultarSQLSelectIdentificador

        'Cria comando
        Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlClient.SqlConnection))

        'Executa
        Try
            ' CType of Nothing to Integer is 0, so an empty result set returns 0.
            Return CType(cmd.ExecuteScalar, Integer)
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            'Trata erro
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the checksum number for one CdCliente and CdPessoaUsuaria. The two codes shape the
    ''' SQL text and, when nonzero, the parameters.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements IClienteDAL._obterNoCheckSum

        'Monta SQL
        Dim sql As String = ClienteDALSQL._obterNoCheckSumSQLSelect(CdCliente, CdPessoaUsuaria)

        'Cria comando
        Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlClient.SqlConnection))

        'Passando parâmetro
        If CdCliente <> Nothing Then
            With cmd
                .Parameters.Add("@CdCliente", SqlDbType.Int)
                .Parameters("@CdCliente").Value = CdCliente
            End With
        End If

        'Passando parâmetro
        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        'Executa
        Try
            ' The first execution only tests for a NULL result, which returns 0. Otherwise the
            ' query runs a second time and CInt converts that result. With no row, ExecuteScalar
            ' gives Nothing, which is not DBNull, so the second run happens and CInt(Nothing) also
            ' returns 0.
            If IsDBNull(cmd.ExecuteScalar) Then
                Return 0
            Else
                Return CInt(cmd.ExecuteScalar)
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            'Trata erro
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns an open reader of Cliente rows for a CdCgcCpf string. The builder receives the same
    ''' string, and an empty or Nothing value adds no parameter.
    ''' </summary>
    Private Function _obterClientePeloCgcCpf(ByRef BDados As BancoDeDados _
                                          , ByRef CdCgcCpf As String _
                        ) As System.Data.Common.DbDataReader _
    Implements IClienteDAL._obterClientePeloCgcCpf

        'Monta SQL
        Dim sql As String = ClienteDALSQL._obterClientePeloCdCgcCpfSQL(CdCgcCpf)

        Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlClient.SqlConnection))

        'Passando parâmetro
        If CdCgcCpf <> String.Empty Then
            ' VarChar without a size, so the length comes from the value, and the string is sent
            ' exactly as given, with no trimming.
            With cmd
                .Parameters.Add("@CdCgcCpf", SqlDbType.VarChar)
                .Parameters("@CdCgcCpf").Value = CdCgcCpf
            End With
        End If

        'Executa
        Try
            ' The reader is returned open, and the caller must close it before reusing the
            ' connection.
            Return cmd.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            'Trata erro
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns one Integer for the given CdFuncionario from fixed SQL text. The code arrives as a
    ''' String but is bound to an Int parameter.
    ''' </summary>
    Private Function _obterCarCobDocliente(ByRef BDados As BancoDeDados, ByRef CdFuncionario As String) As Integer Implements IClienteDAL._obterCarCobDocliente

        'Monta SQL
        Dim sql As String = ClienteDALSQL.SelectCarCobDoclienteSQL()

        'Cria comando
        Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlClient.SqlConnection))

        'Passando parâmetro
        If CType(CdFuncionario, Double) <> Nothing Then
            ' The string is converted to Double only to test it against zero: "0" leaves
            ' @CdFuncionario off, while "12" gives 12 and adds it. Text that is not a number
            ' raises an InvalidCastException here, before the Try, so it is not wrapped.
            With cmd
                .Parameters.Add("@CdFuncionario", SqlDbType.Int)
                ' The stored value is the original string, not the Double. SqlClient converts it
                ' to Int when the command runs, so "12" is sent as 12.
                .Parameters("@CdFuncionario").Value = CdFuncionario
            End With
        End If

        'Executa
        Try
            ' An empty result gives Nothing, which converts to 0.
            Return CType(cmd.ExecuteScalar, Integer)
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            'Trata erro
            Throw ex
        End Try

    End Function

    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ClienteBO As ClienteBO) Implements IClienteDAL._atualizarCheckSumDeRegistroPAF

        'Cria comando
        Dim cmd As System.Data.Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        'Passando parâmetro
        With ClienteBO
            ' The builder always declares @Cd_Pessoa, so a zero CdCliente is sent as NULL rather
            ' than left off.
            If .CdCliente <> Nothing Then
                cmd.Parameters.Item("@Cd_Pessoa").Value = .CdCliente
            Else
                cmd.Parameters.Item("@Cd_Pessoa").Value = Convert.DBNull
            End If
        End With

        'Executa
        Try
            ' No row count is checked, so a CdCliente that matches nothing completes silently.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            'Trata erro
            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' Runs the table-level checksum command. It takes no parameters and needs nothing from a
    ''' ClienteBO.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IClienteDAL._atualizarCheckSumDeTabelaPAF

        'Cria comando
        Dim cmd As System.Data.Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        'Executa
        Try
            ' Only errors are reported; the command's result is not read.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            'Trata erro
            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' Checks the table-level checksum by running fixed SQL and treating a scalar result of 0 as
    ''' valid.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IClienteDAL._validarCheckSumDeTabelaPAF

        'Monta SQL
        Dim sql As String = ClienteDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        'Cria comando
        Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlClient.SqlConnection))

        ' Stays False unless the query returns 0.
        Dim validado As Boolean = False

        'Executa
        Try
            ' ExecuteScalar returns an Object, which is compared late-bound with 0. A result of 0
            ' gives True, and a result of 3 gives False.
            If cmd.ExecuteScalar() = 0 Then
                validado = True
            End If

            Return validado
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            'Trata erro
            Throw ex
        End Try

    End Function

    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ClienteBO As ClienteBO) As Boolean Implements IClienteDAL._validarCheckSumDeRegistroPAF

        'Monta SQL
        Dim sql As String = ClienteDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        'Cria comando
        Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlClient.SqlConnection))

        ' There is no initializer, so the Boolean starts as False, and any result other than 0
        ' returns False.
        Dim validado As Boolean

        'Passando parâmetro
        With ClienteBO
            ' Here @Cd_Pessoa is added only when CdCliente is nonzero, and the SQL text is fixed;
            ' _atualizarCheckSumDeRegistroPAF instead sends NULL for a zero code.
            If .CdCliente <> Nothing Then
                cmd.Parameters.Add("@Cd_Pessoa", SqlDbType.Int)
                cmd.Parameters.Item("@Cd_Pessoa").Value = .CdCliente
            End If
        End With

        'Executa
        Try
            ' Same comparison as the table check: 0 means valid.
            If cmd.ExecuteScalar() = 0 Then
                validado = True
            End If

            Return validado
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            'Trata erro
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns an open reader filtered by up to four values. The builder and the parameter list
    ''' take the same four, and each is dropped when it is zero or empty.
    ''' </summary>
    Private Function _consultarCliente(ByRef BDados As BancoDeDados _
                                     , ByVal CdPessoaUsuaria As Integer _
                                     , ByVal NmCliente As String _
                                     , ByVal CdCgcCpf As String _
                                     , ByVal NoSituacaoCredito As Integer) As System.Data.Common.DbDataReader _
    Implements IClienteDAL._consultarCliente
        'Monta SQL
        Dim sql As String = ClienteDALSQL._consultarClienteSQL(CdPessoaUsuaria, NmCliente, CdCgcCpf, NoSituacaoCredito)

        'Cria comando
        Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlClient.SqlConnection))

        'Passando parâmetro
        If CdPessoaUsuaria <> Nothing Then
            ' CdPessoaUsuaria = 0 adds no parameter.
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        'Passando parâmetro
        If NmCliente <> String.Empty Then
            ' Nothing and "" both skip @NmCliente, because VB string comparison treats them as
            ' equal.
            With cmd
                .Parameters.Add("@NmCliente", SqlDbType.VarChar)
                .Parameters("@NmCliente").Value = NmCliente
            End With
        End If

        'Passando parâmetro
        If CdCgcCpf <> String.Empty Then
            ' CdCgcCpf follows the same empty-string rule as NmCliente.
            With cmd
                .Parameters.Add("@CdCgcCpf", SqlDbType.VarChar)
                .Parameters("@CdCgcCpf").Value = CdCgcCpf
            End With
        End If

        ' A NoSituacaoCredito of 0 means no filter, so the value 0 cannot be searched for, while 2
        ' adds @NoSituacaoCredito = 2.
        If NoSituacaoCredito <> Nothing Then
            With cmd
                .Parameters.Add("@NoSituacaoCredito", SqlDbType.Int)
                .Parameters("@NoSituacaoCredito").Value = NoSituacaoCredito
            End With
        End If

        'Executa
        Try
            ' Returns the open reader to the caller.
            Return cmd.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            'Trata erro
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns an open reader for CdPessoaUsuaria, CdCliente, CdCgcCpf and NoSituacaoCredito. The
    ''' same zero-or-empty rule decides both the SQL text and which parameters are added.
    ''' </summary>
    Private Function _consultarCreditoCliente(ByRef BDados As BancoDeDados _
                                            , ByVal CdPessoaUsuaria As Integer _
                                            , ByVal CdCliente As Integer _
                                            , ByVal CdCgcCpf As String _
                                            , ByVal NoSituacaoCredito As Integer) As System.Data.Common.DbDataReader _
    Implements IClienteDAL._consultarCreditoCliente
        'Monta SQL
        Dim sql As String = ClienteDALSQL._consultarCreditoClienteSQL(CdPessoaUsuaria, CdCliente, CdCgcCpf, NoSituacaoCredito)

        'Cria comando
        Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlClient.SqlConnection))

        'Passando parâmetro
        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        'Passando parâmetro
        If CdCliente <> Nothing Then
            ' CdCliente = 0 adds no @CdCliente, matching what the builder was given.
            With cmd
                .Parameters.Add("@CdCliente", SqlDbType.Int)
                .Parameters("@CdCliente").Value = CdCliente
            End With
        End If

        'Passando parâmetro
        If CdCgcCpf <> String.Empty Then
            With cmd
                .Parameters.Add("@CdCgcCpf", SqlDbType.VarChar)
                .Parameters("@CdCgcCpf").Value = CdCgcCpf
            End With
        End If

        ' The rule is the same as in _consultarCliente: zero means this filter is not sent.
        If NoSituacaoCredito <> Nothing Then
            With cmd
                .Parameters.Add("@NoSituacaoCredito", SqlDbType.Int)
                .Parameters("@NoSituacaoCredito").Value = NoSituacaoCredito
            End With
        End If

        'Executa
        Try
            ' As elsewhere, the caller owns the open reader.
            Return cmd.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            'Trata erro
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Writes NoSituacaoCredito and VlLimite for one Cliente. The SQL builder receives all four
    ''' values, and each parameter is added only when its value differs from its marker: 0 for the
    ''' integers and -1 for the limit.
    ''' </summary>
    Private Sub _alterarCreditoDoCliente(ByRef BDados As BancoDeDados _
                                       , ByVal CdPessoaUsuaria As Integer _
                                       , ByVal CdCliente As Integer _
                                       , ByVal NoSituacaoCredito As Integer _
                                       , ByVal VlLimite As Decimal) Implements IClienteDAL._alterarCreditoDoCliente
        'Monta SQL
        Dim sql As String = ClienteDALSQL._alterarCreditoDoClienteSQL(CdPessoaUsuaria, CdCliente, NoSituacaoCredito, VlLimite)

        'Cria comando
        Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlClient.SqlConnection))

        'Passando parâmetro
        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        'Passando parâmetro
        If CdCliente <> Nothing Then
            With cmd
                .Parameters.Add("@CdCliente", SqlDbType.Int)
                .Parameters("@CdCliente").Value = CdCliente
            End With
        End If

        'Passando parâmetro
        If NoSituacaoCredito <> Nothing Then
            ' A NoSituacaoCredito of 0 adds no parameter, so 0 cannot be written through this
            ' method.
            With cmd
                .Parameters.Add("@NoSituacaoCredito", SqlDbType.Int)
                .Parameters("@NoSituacaoCredito").Value = NoSituacaoCredito
            End With
        End If

        'Passando parâmetro
        If VlLimite <> -1 Then
            ' -1, not 0, marks a missing limit, so a limit of 0 can be written. VlLimite = 0 adds
            ' @VlLimite as Decimal 0, while VlLimite = -1 adds nothing.
            With cmd
                .Parameters.Add("@VlLimite", SqlDbType.Decimal)
                .Parameters("@VlLimite").Value = VlLimite
            End With
        End If

        'Executa
        Try
            ' The row count is ignored, so an update that changes no row raises no error.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            'Trata erro
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Returns an Integer from fixed SQL for one CdPessoaUsuaria and CdCliente.
    ''' </summary>
    Private Function _VerificarSeClientePodeReceberBrinde(ByRef BDados As BancoDeDados _
                                                        , ByVal CdPessoaUsuaria As Integer _
                                                        , ByVal CdCliente As Integer) As Integer Implements IClienteDAL._VerificarSeClientePodeReceberBrinde
        'Monta SQL
        Dim sql As String = ClienteDALSQL._VerificarSeClientePodeReceberBrindeSQL()

        'Cria comando
        Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlClient.SqlConnection))

        'Passando parâmetro
        With cmd
            ' Unlike the other query methods, both parameters are added unconditionally, zero
            ' included.
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        'Passando parâmetro
        With cmd
            ' CdCliente is likewise always bound, even when 0.
            .Parameters.Add("@CdCliente", SqlDbType.Int)
            .Parameters("@CdCliente").Value = CdCliente
        End With

        'Executa
        Try
            ' CInt of Nothing is 0, so an empty result returns 0.
            Return CInt(cmd.ExecuteScalar)
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            'Trata erro
            Throw ex
        End Try

    End Function

#End Region

#Region "Pessoas"

    ''' <summary>
    ''' This method is Public, and its SQL comes from FuncionarioDALSQL._obterPessoaSQL rather than
    ''' ClienteDALSQL. It returns an open reader for CdPessoa.
    ''' </summary>
    Public Function _obterPessoa(ByRef BDados As BancoDeDados, ByRef CdPessoa As Integer) As System.Data.Common.DbDataReader Implements IClienteDAL._obterPessoa

        'Monta SQL
        Dim sql As String = FuncionarioDALSQL._obterPessoaSQL(CdPessoa)

        'Cria comando
        Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

        'Passando parâmetro
        If CdPessoa <> Nothing Then
            ' A zero CdPessoa adds no parameter, matching the value the SQL builder was given.
            With cmd
                .Parameters.Add("@CdPessoa", SqlDbType.Int)
                .Parameters("@CdPessoa").Value = CdPessoa
            End With
        End If

        'Executa
        Try
            ' The reader is returned open and must be closed by the caller.
            Return cmd.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            ' Exceptions other than SqlException are rethrown without wrapping.
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Inserts the Pessoa row for a client. ClienteBO is first copied into a new PessoaBO, and the
    ''' insert command is then filled from that PessoaBO rather than from ClienteBO. CdCliente
    ''' becomes CdPessoa, which ties the Pessoa row to the Cliente row by number.
    ''' </summary>
    Private Sub _incluirPessoa(ByRef BDados As BancoDeDados, ByRef ClienteBO As ClienteBO) Implements IClienteDAL._incluirPessoa

        ' Any field not copied below keeps whatever PessoaBO(BDados) set at construction, and that
        ' value is what gets written.
        Dim Pessoa As New PessoaBO(BDados)
        With ClienteBO
            ' CdCliente is reused as the Pessoa code; a value of 0 later turns into NULL.
            Pessoa.CdPessoa = .CdCliente
            Pessoa.CdCgcCpf = .CdCgcCpf
            Pessoa.CdEpCob = .CdEpCob
            Pessoa.CdEp = .CdEp
            Pessoa.CdIEstRg = .CdIEstRg
            Pessoa.CdTelefone = .CdTelefone
            Pessoa.NoTipoPessoa = .NoTipoPessoa
            ' A default DateTime is not copied, so Pessoa keeps its own initial date.
            If .DtFundNasc <> Nothing Then Pessoa.DtFundNasc = .DtFundNasc
            ' Names are trimmed on copy only when not empty, so " Loja Centro " becomes "Loja
            ' Centro". Nothing or "" leaves NmPessoa at its initial value.
            If .NmCliente <> String.Empty Then Pessoa.NmPessoa = .NmCliente.Trim
            If .NmFantasia <> String.Empty Then Pessoa.NmFantasia = .NmFantasia.Trim
            If .NmFiliacao <> String.Empty Then Pessoa.NmFiliacao = .NmFiliacao.Trim
            ' FlIssRetido is copied only when it is not equal to Nothing, which means not zero or
            ' the default value.
            If .FlIssRetido <> Nothing Then Pessoa.FlIssRetido = .FlIssRetido
            ' NoImovel is copied unconditionally, as are the address codes, CdIMunicipal and
            ' ImPessoa below.
            Pessoa.NoImovel = .NoImovel
            If .DsComplementoCob <> String.Empty Then Pessoa.DsComplementoCob = .DsComplementoCob.Trim
            Pessoa.NoImovelCob = .NoImovelCob
            Pessoa.CdBairro = .CdBairro
            Pessoa.CdTipoLogradouroCob = .CdTipoLogradouroCob
            Pessoa.CdTipoLogradouro = .CdTipoLogradouro
            Pessoa.CdBairroCob = .CdBairroCob
            Pessoa.CdCidadeCob = .CdCidadeCob
            Pessoa.CdUfCob = .CdUfCob
            Pessoa.CdUF = .CdUF
            Pessoa.CdCidade = .CdCidade
            ' ImPessoa is copied as it is, with no check.
            Pessoa.ImPessoa = .ImPessoa
            If .DtInclusao <> Nothing Then Pessoa.DtInclusao = .DtInclusao
            Pessoa.CdIMunicipal = .CdIMunicipal
            If .DsComplemento <> String.Empty Then Pessoa.DsComplemento = .DsComplemento.Trim
            ' NoChecksumPAF is copied only when not empty, and it is not trimmed.
            If .NoChecksumPAF <> String.Empty Then Pessoa.NoChecksumPAF = .NoChecksumPAF
            If .NmLogradouro <> String.Empty Then Pessoa.NmLogradouro = .NmLogradouro.Trim
            If .NmLogradouroCob <> String.Empty Then Pessoa.NmLogradouroCob = .NmLogradouroCob.Trim
            If .DsPontoDeReferencia <> String.Empty Then Pessoa.DsPontoDeReferencia = .DsPontoDeReferencia.Trim
        End With

        'Cria comando
        Dim cmd As System.Data.Common.DbCommand = _consultarPessoaComandoIncluir(BDados.Conexao)

        'Passando parâmetro
        With Pessoa
            ' From here on, the values come from Pessoa, not ClienteBO; a zero CdPessoa is written
            ' as NULL.
            If .CdPessoa <> Nothing Then
                cmd.Parameters.Item("@Cd_Pessoa").Value = .CdPessoa
            Else
                cmd.Parameters.Item("@Cd_Pessoa").Value = Convert.DBNull
            End If
            If .CdBairro <> Nothing Then
                cmd.Parameters.Item("@Cd_Bairro").Value = .CdBairro
            Else
                cmd.Parameters.Item("@Cd_Bairro").Value = Convert.DBNull
            End If
            If .CdBairroCob <> Nothing Then
                cmd.Parameters.Item("@Cd_BairroCob").Value = .CdBairroCob
            Else
                cmd.Parameters.Item("@Cd_BairroCob").Value = Convert.DBNull
            End If
            ' CdCgcCpf is VarChar 18. "" goes out as empty, Nothing as NULL, and longer text is
            ' cut to 18 characters.
            If .CdCgcCpf IsNot Nothing Then
                cmd.Parameters.Item("@Cd_CgcCpf").Value = .CdCgcCpf
            Else
                cmd.Parameters.Item("@Cd_CgcCpf").Value = Convert.DBNull
            End If
            If .CdCidade <> Nothing Then
                cmd.Parameters.Item("@Cd_Cidade").Value = .CdCidade
            Else
                cmd.Parameters.Item("@Cd_Cidade").Value = Convert.DBNull
            End If
            If .CdCidadeCob <> Nothing Then
                cmd.Parameters.Item("@Cd_CidadeCob").Value = .CdCidadeCob
            Else
                cmd.Parameters.Item("@Cd_CidadeCob").Value = Convert.DBNull
            End If
            ' CdEp and CdEpCob are VarChar 9.
            If .CdEp IsNot Nothing Then
                cmd.Parameters.Item("@Cd_Ep").Value = .CdEp
            Else
                cmd.Parameters.Item("@Cd_Ep").Value = Convert.DBNull
            End If
            If .CdEpCob IsNot Nothing Then
                cmd.Parameters.Item("@Cd_EpCob").Value = .CdEpCob
            Else
                cmd.Parameters.Item("@Cd_EpCob").Value = Convert.DBNull
            End If
            If .CdIEstRg IsNot Nothing Then
                cmd.Parameters.Item("@Cd_IEstRg").Value = .CdIEstRg
            Else
                cmd.Parameters.Item("@Cd_IEstRg").Value = Convert.DBNull
            End If
            If .CdIMunicipal IsNot Nothing Then
                cmd.Parameters.Item("@Cd_IMunicipal").Value = .CdIMunicipal
            Else
                cmd.Parameters.Item("@Cd_IMunicipal").Value = Convert.DBNull
            End If
            If .CdTipoLogradouro <> Nothing Then
                cmd.Parameters.Item("@Cd_TipoLogradouro").Value = .CdTipoLogradouro
            Else
                cmd.Parameters.Item("@Cd_TipoLogradouro").Value = Convert.DBNull
            End If
            If .CdTipoLogradouroCob <> Nothing Then
                cmd.Parameters.Item("@Cd_TipoLogradouroCob").Value = .CdTipoLogradouroCob
            Else
                cmd.Parameters.Item("@Cd_TipoLogradouroCob").Value = Convert.DBNull
            End If
            If .CdTelefone IsNot Nothing Then
                cmd.Parameters.Item("@Cd_Telefone").Value = .CdTelefone
            Else
                cmd.Parameters.Item("@Cd_Telefone").Value = Convert.DBNull
            End If
            ' CdUF = 0 is written as NULL, and the same applies to CdUfCob below.
            If .CdUF <> Nothing Then
                cmd.Parameters.Item("@Cd_UF").Value = .CdUF
            Else
                cmd.Parameters.Item("@Cd_UF").Value = Convert.DBNull
            End If
            If .CdUfCob <> Nothing Then
                cmd.Parameters.Item("@Cd_UfCob").Value = .CdUfCob
            Else
                cmd.Parameters.Item("@Cd_UfCob").Value = Convert.DBNull
            End If
            If .DsComplemento IsNot Nothing Then
                cmd.Parameters.Item("@Ds_Complemento").Value = .DsComplemento
            Else
                cmd.Parameters.Item("@Ds_Complemento").Value = Convert.DBNull
            End If
            If .DsComplementoCob IsNot Nothing Then
                cmd.Parameters.Item("@Ds_ComplementoCob").Value = .DsComplementoCob
            Else
                cmd.Parameters.Item("@Ds_ComplementoCob").Value = Convert.DBNull
            End If
            ' A DtFundNasc equal to the DateTime default is written as NULL.
            If .DtFundNasc <> Nothing Then
                cmd.Parameters.Item("@Dt_FundNasc").Value = .DtFundNasc
            Else
                cmd.Parameters.Item("@Dt_FundNasc").Value = Convert.DBNull
            End If
            ' DtInclusao follows the same rule: the default date becomes NULL.
            If .DtInclusao <> Nothing Then
                cmd.Parameters.Item("@Dt_Inclusao").Value = .DtInclusao
            Else
                cmd.Parameters.Item("@Dt_Inclusao").Value = Convert.DBNull
            End If
            ' @Fl_IssRetido is declared as VarChar with size 0, so SqlClient infers the length
            ' from the value; only DBNull.Value becomes NULL.
            If Not IsDBNull(.FlIssRetido) Then
                cmd.Parameters.Item("@Fl_IssRetido").Value = .FlIssRetido
            Else
                cmd.Parameters.Item("@Fl_IssRetido").Value = Convert.DBNull
            End If
            ' IcSincronizado was never copied from ClienteBO, so this writes PessoaBO's own value.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters.Item("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NmFantasia IsNot Nothing Then
                cmd.Parameters.Item("@Nm_Fantasia").Value = .NmFantasia
            Else
                cmd.Parameters.Item("@Nm_Fantasia").Value = Convert.DBNull
            End If
            If .NmFiliacao IsNot Nothing Then
                cmd.Parameters.Item("@Nm_Filiacao").Value = .NmFiliacao
            Else
                cmd.Parameters.Item("@Nm_Filiacao").Value = Convert.DBNull
            End If
            If .NmPessoa IsNot Nothing Then
                cmd.Parameters.Item("@Nm_Pessoa").Value = .NmPessoa
            Else
                cmd.Parameters.Item("@Nm_Pessoa").Value = Convert.DBNull
            End If
            ' NoChecksumPAF is bound as an Int and checked only against DBNull.Value.
            If Not IsDBNull(.NoChecksumPAF) Then
                cmd.Parameters.Item("@No_ChecksumPAF").Value = .NoChecksumPAF
            Else
                cmd.Parameters.Item("@No_ChecksumPAF").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoImovel) Then
                cmd.Parameters.Item("@No_Imovel").Value = .NoImovel
            Else
                cmd.Parameters.Item("@No_Imovel").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoImovelCob) Then
                cmd.Parameters.Item("@No_ImovelCob").Value = .NoImovelCob
            Else
                cmd.Parameters.Item("@No_ImovelCob").Value = Convert.DBNull
            End If
            ' NoTipoPessoa was copied directly from ClienteBO, with no check.
            If Not IsDBNull(.NoTipoPessoa) Then
                cmd.Parameters.Item("@No_TipoPessoa").Value = .NoTipoPessoa
            Else
                cmd.Parameters.Item("@No_TipoPessoa").Value = Convert.DBNull
            End If
            If .NmLogradouro IsNot Nothing Then
                cmd.Parameters.Item("@Nm_Logradouro").Value = .NmLogradouro
            Else
                cmd.Parameters.Item("@Nm_Logradouro").Value = Convert.DBNull
            End If
            If .NmLogradouroCob IsNot Nothing Then
                cmd.Parameters.Item("@Nm_LogradouroCob").Value = .NmLogradouroCob
            Else
                cmd.Parameters.Item("@Nm_LogradouroCob").Value = Convert.DBNull
            End If
            If .DsPontoDeReferencia IsNot Nothing Then
                cmd.Parameters.Item("@Ds_PontoDeReferencia").Value = .DsPontoDeReferencia
            Else
                cmd.Parameters.Item("@Ds_PontoDeReferencia").Value = Convert.DBNull
            End If
            ' ImPessoa goes into an Image parameter declared with size 3000000, which is the most
            ' bytes sent; Nothing becomes NULL.
            If .ImPessoa IsNot Nothing Then
                cmd.Parameters.Item("@Im_Pessoa").Value = .ImPessoa
            Else
                cmd.Parameters.Item("@Im_Pessoa").Value = Convert.DBNull
            End If

        End With

        'Executa
        Try
            ' The row count is not checked.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            'Trata erro
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Updates the Pessoa row tied to a client. It uses the same copy from ClienteBO into a new
    ''' PessoaBO as _incluirPessoa, and the update command from _consultarPessoaComandoAtualizar.
    ''' Both copies and both fill blocks must stay alike for insert and update to store the same
    ''' fields.
    ''' </summary>
    Public Sub _alterarPessoa(ByRef BDados As BancoDeDados, ByRef ClienteBO As ClienteBO) Implements IClienteDAL._alterarPessoa
        Dim Pessoa As New PessoaBO(BDados)
        With ClienteBO
            ' As on insert, CdCliente becomes the Pessoa code.
            Pessoa.CdPessoa = .CdCliente
            Pessoa.CdCgcCpf = .CdCgcCpf
            Pessoa.CdEpCob = .CdEpCob
            Pessoa.CdEp = .CdEp
            Pessoa.CdIEstRg = .CdIEstRg
            Pessoa.CdTelefone = .CdTelefone
            Pessoa.NoTipoPessoa = .NoTipoPessoa
            If .DtFundNasc <> Nothing Then Pessoa.DtFundNasc = .DtFundNasc
            ' The same trimming rule as on insert applies: NmCliente is trimmed into NmPessoa only
            ' when it is not empty.
            If .NmCliente <> String.Empty Then Pessoa.NmPessoa = .NmCliente.Trim
            If .NmFantasia <> String.Empty Then Pessoa.NmFantasia = .NmFantasia.Trim
            If .NmFiliacao <> String.Empty Then Pessoa.NmFiliacao = .NmFiliacao.Trim
            If .FlIssRetido <> Nothing Then Pessoa.FlIssRetido = .FlIssRetido
            Pessoa.NoImovel = .NoImovel
            If .DsComplementoCob <> String.Empty Then Pessoa.DsComplementoCob = .DsComplementoCob.Trim
            Pessoa.NoImovelCob = .NoImovelCob
            Pessoa.CdBairro = .CdBairro
            Pessoa.CdTipoLogradouroCob = .CdTipoLogradouroCob
            Pessoa.CdTipoLogradouro = .CdTipoLogradouro
            Pessoa.CdBairroCob = .CdBairroCob
            Pessoa.CdCidadeCob = .CdCidadeCob
            Pessoa.CdUfCob = .CdUfCob
            Pessoa.CdUF = .CdUF
            Pessoa.CdCidade = .CdCidade
            Pessoa.ImPessoa = .ImPessoa
            If .DtInclusao <> Nothing Then Pessoa.DtInclusao = .DtInclusao
            Pessoa.CdIMunicipal = .CdIMunicipal
            If .DsComplemento <> String.Empty Then Pessoa.DsComplemento = .DsComplemento.Trim
            If .NoChecksumPAF <> String.Empty Then Pessoa.NoChecksumPAF = .NoChecksumPAF
            If .NmLogradouro <> String.Empty Then Pessoa.NmLogradouro = .NmLogradouro.Trim
            If .NmLogradouroCob <> String.Empty Then Pessoa.NmLogradouroCob = .NmLogradouroCob.Trim
            If .DsPontoDeReferencia <> String.Empty Then Pessoa.DsPontoDeReferencia = .DsPontoDeReferencia.Trim
        End With

        'Cria comando
        Dim cmd As System.Data.Common.DbCommand = _consultarPessoaComandoAtualizar(BDados.Conexao)

        'Passando parâmetro
        With Pessoa
            ' This fill block uses the same null checks as the Pessoa insert, reading from the
            ' PessoaBO copy.
            If .CdPessoa <> Nothing Then
                cmd.Parameters.Item("@Cd_Pessoa").Value = .CdPessoa
            Else
                cmd.Parameters.Item("@Cd_Pessoa").Value = Convert.DBNull
            End If
            If .CdBairro <> Nothing Then
                cmd.Parameters.Item("@Cd_Bairro").Value = .CdBairro
            Else
                cmd.Parameters.Item("@Cd_Bairro").Value = Convert.DBNull
            End If
            If .CdBairroCob <> Nothing Then
                cmd.Parameters.Item("@Cd_BairroCob").Value = .CdBairroCob
            Else
                cmd.Parameters.Item("@Cd_BairroCob").Value = Convert.DBNull
            End If
            If .CdCgcCpf IsNot Nothing Then
                cmd.Parameters.Item("@Cd_CgcCpf").Value = .CdCgcCpf
            Else
                cmd.Parameters.Item("@Cd_CgcCpf").Value = Convert.DBNull
            End If
            If .CdCidade <> Nothing Then
                cmd.Parameters.Item("@Cd_Cidade").Value = .CdCidade
            Else
                cmd.Parameters.Item("@Cd_Cidade").Value = Convert.DBNull
            End If
            If .CdCidadeCob <> Nothing Then
                cmd.Parameters.Item("@Cd_CidadeCob").Value = .CdCidadeCob
            Else
                cmd.Parameters.Item("@Cd_CidadeCob").Value = Convert.DBNull
            End If
            If .CdEp IsNot Nothing Then
                cmd.Parameters.Item("@Cd_Ep").Value = .CdEp
            Else
                cmd.Parameters.Item("@Cd_Ep").Value = Convert.DBNull
            End If
            If .CdEpCob IsNot Nothing Then
                cmd.Parameters.Item("@Cd_EpCob").Value = .CdEpCob
            Else
                cmd.Parameters.Item("@Cd_EpCob").Value = Convert.DBNull
            End If
            If .CdIEstRg IsNot Nothing Then
                cmd.Parameters.Item("@Cd_IEstRg").Value = .CdIEstRg
            Else
                cmd.Parameters.Item("@Cd_IEstRg").Value = Convert.DBNull
            End If
            If .CdIMunicipal IsNot Nothing Then
                cmd.Parameters.Item("@Cd_IMunicipal").Value = .CdIMunicipal
            Else
                cmd.Parameters.Item("@Cd_IMunicipal").Value = Convert.DBNull
            End If
            If .CdTipoLogradouro <> Nothing Then
                cmd.Parameters.Item("@Cd_TipoLogradouro").Value = .CdTipoLogradouro
            Else
                cmd.Parameters.Item("@Cd_TipoLogradouro").Value = Convert.DBNull
            End If
            If .CdTipoLogradouroCob <> Nothing Then
                cmd.Parameters.Item("@Cd_TipoLogradouroCob").Value = .CdTipoLogradouroCob
            Else
                cmd.Parameters.Item("@Cd_TipoLogradouroCob").Value = Convert.DBNull
            End If
            If .CdTelefone IsNot Nothing Then
                cmd.Parameters.Item("@Cd_Telefone").Value = .CdTelefone
            Else
                cmd.Parameters.Item("@Cd_Telefone").Value = Convert.DBNull
            End If
            If .CdUF <> Nothing Then
                cmd.Parameters.Item("@Cd_UF").Value = .CdUF
            Else
                cmd.Parameters.Item("@Cd_UF").Value = Convert.DBNull
            End If
            If .CdUfCob <> Nothing Then
                cmd.Parameters.Item("@Cd_UfCob").Value = .CdUfCob
            Else
                cmd.Parameters.Item("@Cd_UfCob").Value = Convert.DBNull
            End If
            If .DsComplemento IsNot Nothing Then
                cmd.Parameters.Item("@Ds_Complemento").Value = .DsComplemento
            Else
                cmd.Parameters.Item("@Ds_Complemento").Value = Convert.DBNull
            End If
            If .DsComplementoCob IsNot Nothing Then
                cmd.Parameters.Item("@Ds_ComplementoCob").Value = .DsComplementoCob
            Else
                cmd.Parameters.Item("@Ds_ComplementoCob").Value = Convert.DBNull
            End If
            If .DtFundNasc <> Nothing Then
                cmd.Parameters.Item("@Dt_FundNasc").Value = .DtFundNasc
            Else
                cmd.Parameters.Item("@Dt_FundNasc").Value = Convert.DBNull
            End If
            If .DtInclusao <> Nothing Then
                cmd.Parameters.Item("@Dt_Inclusao").Value = .DtInclusao
            Else
                cmd.Parameters.Item("@Dt_Inclusao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlIssRetido) Then
                cmd.Parameters.Item("@Fl_IssRetido").Value = .FlIssRetido
            Else
                cmd.Parameters.Item("@Fl_IssRetido").Value = Convert.DBNull
            End If
            ' As on insert, IcSincronizado is PessoaBO's own value, not one taken from ClienteBO.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters.Item("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NmFantasia IsNot Nothing Then
                cmd.Parameters.Item("@Nm_Fantasia").Value = .NmFantasia
            Else
                cmd.Parameters.Item("@Nm_Fantasia").Value = Convert.DBNull
            End If
            If .NmFiliacao IsNot Nothing Then
                cmd.Parameters.Item("@Nm_Filiacao").Value = .NmFiliacao
            Else
                cmd.Parameters.Item("@Nm_Filiacao").Value = Convert.DBNull
            End If
            If .NmPessoa IsNot Nothing Then
                cmd.Parameters.Item("@Nm_Pessoa").Value = .NmPessoa
            Else
                cmd.Parameters.Item("@Nm_Pessoa").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoChecksumPAF) Then
                cmd.Parameters.Item("@No_ChecksumPAF").Value = .NoChecksumPAF
            Else
                cmd.Parameters.Item("@No_ChecksumPAF").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoImovel) Then
                cmd.Parameters.Item("@No_Imovel").Value = .NoImovel
            Else
                cmd.Parameters.Item("@No_Imovel").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoImovelCob) Then
                cmd.Parameters.Item("@No_ImovelCob").Value = .NoImovelCob
            Else
                cmd.Parameters.Item("@No_ImovelCob").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoPessoa) Then
                cmd.Parameters.Item("@No_TipoPessoa").Value = .NoTipoPessoa
            Else
                cmd.Parameters.Item("@No_TipoPessoa").Value = Convert.DBNull
            End If
            If .NmLogradouro IsNot Nothing Then
                cmd.Parameters.Item("@Nm_Logradouro").Value = .NmLogradouro
            Else
                cmd.Parameters.Item("@Nm_Logradouro").Value = Convert.DBNull
            End If
            If .NmLogradouroCob IsNot Nothing Then
                cmd.Parameters.Item("@Nm_LogradouroCob").Value = .NmLogradouroCob
            Else
                cmd.Parameters.Item("@Nm_LogradouroCob").Value = Convert.DBNull
            End If
            If .DsPontoDeReferencia IsNot Nothing Then
                cmd.Parameters.Item("@Ds_PontoDeReferencia").Value = .DsPontoDeReferencia
            Else
                cmd.Parameters.Item("@Ds_PontoDeReferencia").Value = Convert.DBNull
            End If
            ' ImPessoa is sent as an Image value; only Nothing becomes NULL.
            If .ImPessoa IsNot Nothing Then
                cmd.Parameters.Item("@Im_Pessoa").Value = .ImPessoa
            Else
                cmd.Parameters.Item("@Im_Pessoa").Value = Convert.DBNull
            End If

        End With

        'Executa
        Try
            ' No error is raised when no row changes.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            'Trata erro
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the Pessoa row for CdPessoa. The code is assigned exactly as given, zero included.
    ''' </summary>
    Public Sub _excluirPessoa(ByRef BDados As BancoDeDados, ByRef CdPessoa As Integer) Implements IClienteDAL._excluirPessoa

        'Cria comando
        Dim cmd As System.Data.Common.DbCommand = _consultarPessoaComandoExcluir(BDados.Conexao, CdPessoa)

        'Passando parâmetro
        cmd.Parameters.Item("@Cd_Pessoa").Value = CdPessoa

        'Executa
        Try
            ' The row count is ignored.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            'Trata erro
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Checks whether a Pessoa row exists, using PessoaDALSQL._existeSQLSelect and the same "empty
    ''' text means False" rule as _existe.
    ''' </summary>
    Public Function _existePessoa(ByRef BDados As BancoDeDados, ByRef CdPessoa As Integer) As Boolean Implements IClienteDAL._existePessoa

        'Monta SQL
        Dim sql As String = PessoaDALSQL._existeSQLSelect(CdPessoa)

        'Cria comando
        Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlClient.SqlConnection))
        ' Holds the scalar as text for the emptiness test below.
        Dim result As String

        'Passando parâmetro
        If CdPessoa <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoa", SqlDbType.Int)
                .Parameters("@CdPessoa").Value = CdPessoa
            End With
        End If

        'Executa
        Try
            ' No row gives Nothing, CStr turns it into "", and the result is False; any non-empty
            ' first value gives True.
            result = CStr(cmd.ExecuteScalar)
            If result <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            'Trata erro
            Throw ex
        End Try

    End Function

#End Region

#Region "Comandos"

    ''' <summary>
    ''' Builds the INSERT command for a Cliente row, with every parameter declared by name, type,
    ''' size and source column but no value; _incluir then sets each value by name. The fourth
    ''' argument is SourceColumn, which only a data adapter reads. For VarChar the size limits what
    ''' is sent, so a 40-character Nm_Observacao goes out as its first 30 characters, while for Int,
    ''' Bit and Decimal the size has no effect on the value.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        'Monta SQL
        Dim sql As String = ClienteDALSQL._consultarSQLInsert()

        'Cria comando
        Dim cmd As New SqlCommand(sql, CType(conexao, SqlClient.SqlConnection))

        'Cria parâmetros
        cmd.Parameters.Add("@Cd_CarCob", SqlDbType.Int, 10, "Cd_CarCob")
        ' The parameter names here are the exact keys _incluir uses with Parameters.Item.
        cmd.Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
        cmd.Parameters.Add("@Cd_CondPagCartaFrete", SqlDbType.Int, 10, "Cd_CondPagCartaFrete")
        cmd.Parameters.Add("@Cd_GrupoCliente", SqlDbType.Int, 10, "Cd_GrupoCliente")
        cmd.Parameters.Add("@Cd_Pag", SqlDbType.Int, 10, "Cd_Pag")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ' Columns of this kind are limited to 200 characters.
        cmd.Parameters.Add("@Ds_EMail", SqlDbType.VarChar, 200, "Ds_EMail")
        cmd.Parameters.Add("@Ds_ObservacaoNfFatura", SqlDbType.VarChar, 250, "Ds_ObservacaoNfFatura")
        cmd.Parameters.Add("@Fl_BloqAutCredito", SqlDbType.Int, 10, "Fl_BloqAutCredito")
        cmd.Parameters.Add("@Fl_CanCredito", SqlDbType.Int, 10, "Fl_CanCredito")
        cmd.Parameters.Add("@Fl_CarCob1", SqlDbType.Int, 10, "Fl_CarCob1")
        cmd.Parameters.Add("@Fl_CarCob2", SqlDbType.Int, 10, "Fl_CarCob2")
        cmd.Parameters.Add("@Fl_CarCob3", SqlDbType.Int, 10, "Fl_CarCob3")
        cmd.Parameters.Add("@Fl_ChequeEmissao", SqlDbType.Int, 10, "Fl_ChequeEmissao")
        cmd.Parameters.Add("@Fl_ChequeEmissaoPreDatado", SqlDbType.Int, 10, "Fl_ChequeEmissaoPreDatado")
        cmd.Parameters.Add("@Fl_ChequeTerceiro", SqlDbType.Int, 10, "Fl_ChequeTerceiro")
        cmd.Parameters.Add("@Fl_CupomAssinado", SqlDbType.Int, 10, "Fl_CupomAssinado")
        cmd.Parameters.Add("@Fl_DigCampoExtraCF", SqlDbType.Int, 10, "Fl_DigCampoExtraCF")
        cmd.Parameters.Add("@Fl_ProAdmCobranca", SqlDbType.Int, 10, "Fl_ProAdmCobranca")
        cmd.Parameters.Add("@Fl_SempreConsultarCheque", SqlDbType.Int, 10, "Fl_SempreConsultarCheque")
        ' The Ic_ flags are Bit, and the 6 passed as size is not used for a Bit.
        cmd.Parameters.Add("@Ic_DestacarIcmsST", SqlDbType.Bit, 6, "Ic_DestacarIcmsST")
        cmd.Parameters.Add("@Ic_ExigirHodometroNaVenda", SqlDbType.Bit, 6, "Ic_ExigirHodometroNaVenda")
        cmd.Parameters.Add("@Ic_ExigirRequisicaoNaVenda", SqlDbType.Bit, 6, "Ic_ExigirRequisicaoNaVenda")
        ' @Ic_MascaraCampoExtraCF is VarChar 50, unlike the other Ic_ parameters.
        cmd.Parameters.Add("@Ic_MascaraCampoExtraCF", SqlDbType.VarChar, 50, "Ic_MascaraCampoExtraCF")
        ' @Ic_PermitidoCartaFrete is an Int, not a Bit, unlike its neighbours.
        cmd.Parameters.Add("@Ic_PermitidoCartaFrete", SqlDbType.Int, 10, "Ic_PermitidoCartaFrete")
        cmd.Parameters.Add("@Ic_PermitidoNegociarPrecoCartaFrete", SqlDbType.Bit, 6, "Ic_PermitidoNegociarPrecoCartaFrete")
        cmd.Parameters.Add("@Ic_PermitidoNegociarPrecoVendaAcertada", SqlDbType.Bit, 6, "Ic_PermitidoNegociarPrecoVendaAcertada")
        cmd.Parameters.Add("@Ic_PermitidoVale", SqlDbType.Bit, 6, "Ic_PermitidoVale")
        cmd.Parameters.Add("@Ic_RestringirVeiculo", SqlDbType.Bit, 6, "Ic_RestringirVeiculo")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Nm_EMailAtualizacao", SqlDbType.VarChar, 200, "Nm_EMailAtualizacao")
        cmd.Parameters.Add("@Nm_EMailContasPagar", SqlDbType.VarChar, 200, "Nm_EMailContasPagar")
        cmd.Parameters.Add("@Nm_InfFreAba", SqlDbType.VarChar, 150, "Nm_InfFreAba")
        ' @Nm_Observacao is VarChar 30, much shorter than @Ds_Observacao further down.
        cmd.Parameters.Add("@Nm_Observacao", SqlDbType.VarChar, 30, "Nm_Observacao")
        cmd.Parameters.Add("@Nm_RefBan1", SqlDbType.VarChar, 45, "Nm_RefBan1")
        cmd.Parameters.Add("@Nm_RefBan2", SqlDbType.VarChar, 45, "Nm_RefBan2")
        cmd.Parameters.Add("@Nm_RefBan3", SqlDbType.VarChar, 45, "Nm_RefBan3")
        cmd.Parameters.Add("@Nm_RefCom1", SqlDbType.VarChar, 45, "Nm_RefCom1")
        cmd.Parameters.Add("@Nm_RefCom2", SqlDbType.VarChar, 45, "Nm_RefCom2")
        cmd.Parameters.Add("@Nm_RefCom3", SqlDbType.VarChar, 45, "Nm_RefCom3")
        cmd.Parameters.Add("@Nm_RefPes1", SqlDbType.VarChar, 45, "Nm_RefPes1")
        cmd.Parameters.Add("@Nm_RefPes2", SqlDbType.VarChar, 45, "Nm_RefPes2")
        cmd.Parameters.Add("@Nm_RefPes3", SqlDbType.VarChar, 45, "Nm_RefPes3")
        cmd.Parameters.Add("@No_ConcederBrinde", SqlDbType.Int, 10, "No_ConcederBrinde")
        cmd.Parameters.Add("@No_LayOutArqImpCartoes", SqlDbType.Int, 10, "No_LayOutArqImpCartoes")
        cmd.Parameters.Add("@No_ModoRelacionarCupomNfe", SqlDbType.Int, 10, "No_ModoRelacionarCupomNfe")
        cmd.Parameters.Add("@No_QuandoConsiderarCondEspecialPreco", SqlDbType.Int, 10, "No_QuandoConsiderarCondEspecialPreco")
        cmd.Parameters.Add("@No_RestricaoDeVenda", SqlDbType.Int, 10, "No_RestricaoDeVenda")
        cmd.Parameters.Add("@No_SituacaoCredito", SqlDbType.Int, 10, "No_SituacaoCredito")
        cmd.Parameters.Add("@No_TipoEnvioNF", SqlDbType.Int, 10, "No_TipoEnvioNF")
        cmd.Parameters.Add("@No_TipoPagamento", SqlDbType.Int, 10, "No_TipoPagamento")
        cmd.Parameters.Add("@No_TipoPesoCalculoFrete", SqlDbType.Int, 10, "No_TipoPesoCalculoFrete")
        cmd.Parameters.Add("@Te_LblCampoExtraCF", SqlDbType.VarChar, 20, "Te_LblCampoExtraCF")
        ' The Tl_ parameters are VarChar 13, and @TL_RefBan1 keeps its capital L, which the fill
        ' blocks match.
        cmd.Parameters.Add("@TL_RefBan1", SqlDbType.VarChar, 13, "TL_RefBan1")
        cmd.Parameters.Add("@Tl_RefBan2", SqlDbType.VarChar, 13, "Tl_RefBan2")
        cmd.Parameters.Add("@Tl_RefBan3", SqlDbType.VarChar, 13, "Tl_RefBan3")
        cmd.Parameters.Add("@Tl_RefCom1", SqlDbType.VarChar, 13, "Tl_RefCom1")
        cmd.Parameters.Add("@Tl_RefCom2", SqlDbType.VarChar, 13, "Tl_RefCom2")
        cmd.Parameters.Add("@Tl_RefCom3", SqlDbType.VarChar, 13, "Tl_RefCom3")
        cmd.Parameters.Add("@Tl_RefPes1", SqlDbType.VarChar, 13, "Tl_RefPes1")
        cmd.Parameters.Add("@Tl_RefPes2", SqlDbType.VarChar, 13, "Tl_RefPes2")
        cmd.Parameters.Add("@Tl_RefPes3", SqlDbType.VarChar, 13, "Tl_RefPes3")
        ' The four rate and value parameters are Decimal.
        cmd.Parameters.Add("@Tx_AcrPag", SqlDbType.Decimal, 15, "Tx_AcrPag")
        cmd.Parameters.Add("@Tx_DesPag", SqlDbType.Decimal, 15, "Tx_DesPag")
        cmd.Parameters.Add("@Vl_Limite", SqlDbType.Decimal, 15, "Vl_Limite")
        cmd.Parameters.Add("@Vl_Salario", SqlDbType.Decimal, 15, "Vl_Salario")
        ' 8000 is the largest size a VarChar parameter takes below varchar(max).
        cmd.Parameters.Add("@Ds_Observacao", SqlDbType.VarChar, 8000, "Ds_Observacao")
        cmd.Parameters.Add("@Nm_ApelidoPortalCliente", SqlDbType.VarChar, 10, "Nm_ApelidoPortalCliente")
        cmd.Parameters.Add("@Ic_MostrarLimiteDisponivelNaNfce", SqlDbType.Bit, 6, "Ic_MostrarLimiteDisponivelNaNfce")

        ' This parameter is declared last. The fill blocks look it up by name, so its position
        ' does not matter.
        cmd.Parameters.Add("@Ic_GerarBoletoNoFaturamento", SqlDbType.Bit, 6, "Ic_GerarBoletoNoFaturamento")

        ' The command is returned without being executed; it runs on the connection passed in.
        Return cmd

    End Function

    ''' <summary>
    ''' Declares the same parameter list as _consultarComandoIncluir, on the UPDATE text from
    ''' _consultarSQLUpdate. The two lists must stay identical because _alterar fills the same
    ''' names.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        'Monta SQL
        Dim sql As String = ClienteDALSQL._consultarSQLUpdate()

        'Cria comando
        Dim cmd As New SqlCommand(sql, CType(conexao, SqlClient.SqlConnection))

        'Cria parâmetros
        cmd.Parameters.Add("@Cd_CarCob", SqlDbType.Int, 10, "Cd_CarCob")
        ' @Cd_Cliente is declared here exactly as on insert.
        cmd.Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
        cmd.Parameters.Add("@Cd_CondPagCartaFrete", SqlDbType.Int, 10, "Cd_CondPagCartaFrete")
        cmd.Parameters.Add("@Cd_GrupoCliente", SqlDbType.Int, 10, "Cd_GrupoCliente")
        cmd.Parameters.Add("@Cd_Pag", SqlDbType.Int, 10, "Cd_Pag")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Ds_EMail", SqlDbType.VarChar, 200, "Ds_EMail")
        cmd.Parameters.Add("@Ds_ObservacaoNfFatura", SqlDbType.VarChar, 250, "Ds_ObservacaoNfFatura")
        cmd.Parameters.Add("@Fl_BloqAutCredito", SqlDbType.Int, 10, "Fl_BloqAutCredito")
        cmd.Parameters.Add("@Fl_CanCredito", SqlDbType.Int, 10, "Fl_CanCredito")
        cmd.Parameters.Add("@Fl_CarCob1", SqlDbType.Int, 10, "Fl_CarCob1")
        cmd.Parameters.Add("@Fl_CarCob2", SqlDbType.Int, 10, "Fl_CarCob2")
        cmd.Parameters.Add("@Fl_CarCob3", SqlDbType.Int, 10, "Fl_CarCob3")
        cmd.Parameters.Add("@Fl_ChequeEmissao", SqlDbType.Int, 10, "Fl_ChequeEmissao")
        cmd.Parameters.Add("@Fl_ChequeEmissaoPreDatado", SqlDbType.Int, 10, "Fl_ChequeEmissaoPreDatado")
        cmd.Parameters.Add("@Fl_ChequeTerceiro", SqlDbType.Int, 10, "Fl_ChequeTerceiro")
        cmd.Parameters.Add("@Fl_CupomAssinado", SqlDbType.Int, 10, "Fl_CupomAssinado")
        cmd.Parameters.Add("@Fl_DigCampoExtraCF", SqlDbType.Int, 10, "Fl_DigCampoExtraCF")
        cmd.Parameters.Add("@Fl_ProAdmCobranca", SqlDbType.Int, 10, "Fl_ProAdmCobranca")
        cmd.Parameters.Add("@Fl_SempreConsultarCheque", SqlDbType.Int, 10, "Fl_SempreConsultarCheque")
        cmd.Parameters.Add("@Ic_DestacarIcmsST", SqlDbType.Bit, 6, "Ic_DestacarIcmsST")
        cmd.Parameters.Add("@Ic_ExigirHodometroNaVenda", SqlDbType.Bit, 6, "Ic_ExigirHodometroNaVenda")
        cmd.Parameters.Add("@Ic_ExigirRequisicaoNaVenda", SqlDbType.Bit, 6, "Ic_ExigirRequisicaoNaVenda")
        cmd.Parameters.Add("@Ic_MascaraCampoExtraCF", SqlDbType.VarChar, 50, "Ic_MascaraCampoExtraCF")
        cmd.Parameters.Add("@Ic_PermitidoCartaFrete", SqlDbType.Int, 10, "Ic_PermitidoCartaFrete")
        cmd.Parameters.Add("@Ic_PermitidoNegociarPrecoCartaFrete", SqlDbType.Bit, 6, "Ic_PermitidoNegociarPrecoCartaFrete")
        cmd.Parameters.Add("@Ic_PermitidoNegociarPrecoVendaAcertada", SqlDbType.Bit, 6, "Ic_PermitidoNegociarPrecoVendaAcertada")
        cmd.Parameters.Add("@Ic_PermitidoVale", SqlDbType.Bit, 6, "Ic_PermitidoVale")
        cmd.Parameters.Add("@Ic_RestringirVeiculo", SqlDbType.Bit, 6, "Ic_RestringirVeiculo")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Nm_EMailAtualizacao", SqlDbType.VarChar, 200, "Nm_EMailAtualizacao")
        cmd.Parameters.Add("@Nm_EMailContasPagar", SqlDbType.VarChar, 200, "Nm_EMailContasPagar")
        cmd.Parameters.Add("@Nm_InfFreAba", SqlDbType.VarChar, 150, "Nm_InfFreAba")
        cmd.Parameters.Add("@Nm_Observacao", SqlDbType.VarChar, 30, "Nm_Observacao")
        cmd.Parameters.Add("@Nm_RefBan1", SqlDbType.VarChar, 45, "Nm_RefBan1")
        cmd.Parameters.Add("@Nm_RefBan2", SqlDbType.VarChar, 45, "Nm_RefBan2")
        cmd.Parameters.Add("@Nm_RefBan3", SqlDbType.VarChar, 45, "Nm_RefBan3")
        cmd.Parameters.Add("@Nm_RefCom1", SqlDbType.VarChar, 45, "Nm_RefCom1")
        cmd.Parameters.Add("@Nm_RefCom2", SqlDbType.VarChar, 45, "Nm_RefCom2")
        cmd.Parameters.Add("@Nm_RefCom3", SqlDbType.VarChar, 45, "Nm_RefCom3")
        cmd.Parameters.Add("@Nm_RefPes1", SqlDbType.VarChar, 45, "Nm_RefPes1")
        cmd.Parameters.Add("@Nm_RefPes2", SqlDbType.VarChar, 45, "Nm_RefPes2")
        cmd.Parameters.Add("@Nm_RefPes3", SqlDbType.VarChar, 45, "Nm_RefPes3")
        cmd.Parameters.Add("@No_ConcederBrinde", SqlDbType.Int, 10, "No_ConcederBrinde")
        cmd.Parameters.Add("@No_LayOutArqImpCartoes", SqlDbType.Int, 10, "No_LayOutArqImpCartoes")
        cmd.Parameters.Add("@No_ModoRelacionarCupomNfe", SqlDbType.Int, 10, "No_ModoRelacionarCupomNfe")
        cmd.Parameters.Add("@No_QuandoConsiderarCondEspecialPreco", SqlDbType.Int, 10, "No_QuandoConsiderarCondEspecialPreco")
        cmd.Parameters.Add("@No_RestricaoDeVenda", SqlDbType.Int, 10, "No_RestricaoDeVenda")
        cmd.Parameters.Add("@No_SituacaoCredito", SqlDbType.Int, 10, "No_SituacaoCredito")
        cmd.Parameters.Add("@No_TipoEnvioNF", SqlDbType.Int, 10, "No_TipoEnvioNF")
        cmd.Parameters.Add("@No_TipoPagamento", SqlDbType.Int, 10, "No_TipoPagamento")
        cmd.Parameters.Add("@No_TipoPesoCalculoFrete", SqlDbType.Int, 10, "No_TipoPesoCalculoFrete")
        cmd.Parameters.Add("@Te_LblCampoExtraCF", SqlDbType.VarChar, 20, "Te_LblCampoExtraCF")
        cmd.Parameters.Add("@TL_RefBan1", SqlDbType.VarChar, 13, "TL_RefBan1")
        cmd.Parameters.Add("@Tl_RefBan2", SqlDbType.VarChar, 13, "Tl_RefBan2")
        cmd.Parameters.Add("@Tl_RefBan3", SqlDbType.VarChar, 13, "Tl_RefBan3")
        cmd.Parameters.Add("@Tl_RefCom1", SqlDbType.VarChar, 13, "Tl_RefCom1")
        cmd.Parameters.Add("@Tl_RefCom2", SqlDbType.VarChar, 13, "Tl_RefCom2")
        cmd.Parameters.Add("@Tl_RefCom3", SqlDbType.VarChar, 13, "Tl_RefCom3")
        cmd.Parameters.Add("@Tl_RefPes1", SqlDbType.VarChar, 13, "Tl_RefPes1")
        cmd.Parameters.Add("@Tl_RefPes2", SqlDbType.VarChar, 13, "Tl_RefPes2")
        cmd.Parameters.Add("@Tl_RefPes3", SqlDbType.VarChar, 13, "Tl_RefPes3")
        cmd.Parameters.Add("@Tx_AcrPag", SqlDbType.Decimal, 15, "Tx_AcrPag")
        cmd.Parameters.Add("@Tx_DesPag", SqlDbType.Decimal, 15, "Tx_DesPag")
        cmd.Parameters.Add("@Vl_Limite", SqlDbType.Decimal, 15, "Vl_Limite")
        cmd.Parameters.Add("@Vl_Salario", SqlDbType.Decimal, 15, "Vl_Salario")
        cmd.Parameters.Add("@Ds_Observacao", SqlDbType.VarChar, 8000, "Ds_Observacao")
        cmd.Parameters.Add("@Nm_ApelidoPortalCliente", SqlDbType.VarChar, 10, "Nm_ApelidoPortalCliente")
        cmd.Parameters.Add("@Ic_MostrarLimiteDisponivelNaNfce", SqlDbType.Bit, 6, "Ic_MostrarLimiteDisponivelNaNfce")
        ' This is the last parameter and matches _alterar's last assignment.
        cmd.Parameters.Add("@Ic_GerarBoletoNoFaturamento", SqlDbType.Bit, 6, "Ic_GerarBoletoNoFaturamento")

        ' The command is returned unexecuted and still unfilled.
        Return cmd

    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbCommand

        'Monta SQL
        Dim sql As String = ClienteDALSQL._consultarSQLDelete()

        'Cria comando
        Dim cmd As New SqlCommand(sql, CType(conexao, SqlClient.SqlConnection))

        'Cria parâmetros
        cmd.Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
        ' The name uses the underscore form that _excluir looks up.
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ' The command is returned without values.
        Return cmd

    End Function

    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        'Monta SQL
        Dim sql As String = ClienteDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        'Cria comando
        Dim cmd As New SqlCommand(sql, CType(conexao, SqlClient.SqlConnection))


        'Cria parâmetros
        cmd.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
        ' The command is returned unexecuted.
        Return cmd

    End Function

    ''' <summary>
    ''' The table-level checksum command has no parameters, so nothing is declared.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        'Monta SQL
        Dim sql As String = ClienteDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        'Cria comando
        Dim cmd As New SqlCommand(sql, CType(conexao, SqlClient.SqlConnection))

        ' The command is returned unexecuted.
        Return cmd

    End Function

    ''' <summary>
    ''' Builds the Pessoa INSERT command with every parameter declared and no values; _incluirPessoa
    ''' fills them from the PessoaBO copy.
    ''' </summary>
    Private Function _consultarPessoaComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        'Monta SQL
        Dim sql As String = ClienteDALSQL._consultarPessoaSQLInsert()

        'Cria comando
        Dim cmd As New SqlCommand(sql, CType(conexao, SqlClient.SqlConnection))

        'Cria parâmetros
        cmd.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
        cmd.Parameters.Add("@Cd_Bairro", SqlDbType.Int, 10, "Cd_Bairro")
        cmd.Parameters.Add("@Cd_BairroCob", SqlDbType.Int, 10, "Cd_BairroCob")
        ' @Cd_CgcCpf holds up to 18 characters.
        cmd.Parameters.Add("@Cd_CgcCpf", SqlDbType.VarChar, 18, "Cd_CgcCpf")
        cmd.Parameters.Add("@Cd_Cidade", SqlDbType.Int, 10, "Cd_Cidade")
        cmd.Parameters.Add("@Cd_CidadeCob", SqlDbType.Int, 10, "Cd_CidadeCob")
        cmd.Parameters.Add("@Cd_Ep", SqlDbType.VarChar, 9, "Cd_Ep")
        cmd.Parameters.Add("@Cd_EpCob", SqlDbType.VarChar, 9, "Cd_EpCob")
        cmd.Parameters.Add("@Cd_IEstRg", SqlDbType.VarChar, 25, "Cd_IEstRg")
        cmd.Parameters.Add("@Cd_IMunicipal", SqlDbType.VarChar, 14, "Cd_IMunicipal")
        cmd.Parameters.Add("@Cd_TipoLogradouro", SqlDbType.Int, 10, "Cd_TipoLogradouro")
        cmd.Parameters.Add("@Cd_TipoLogradouroCob", SqlDbType.Int, 10, "Cd_TipoLogradouroCob")
        ' @Cd_Telefone holds up to 59 characters.
        cmd.Parameters.Add("@Cd_Telefone", SqlDbType.VarChar, 59, "Cd_Telefone")
        cmd.Parameters.Add("@Cd_UF", SqlDbType.Int, 10, "Cd_UF")
        cmd.Parameters.Add("@Cd_UfCob", SqlDbType.Int, 10, "Cd_UfCob")
        cmd.Parameters.Add("@Ds_Complemento", SqlDbType.VarChar, 60, "Ds_Complemento")
        cmd.Parameters.Add("@Ds_ComplementoCob", SqlDbType.VarChar, 60, "Ds_ComplementoCob")
        ' DateTime is fixed-size, so the 10 passed as size has no effect.
        cmd.Parameters.Add("@Dt_FundNasc", SqlDbType.DateTime, 10, "Dt_FundNasc")
        cmd.Parameters.Add("@Dt_Inclusao", SqlDbType.DateTime, 10, "Dt_Inclusao")
        ' Size 0 on these two VarChar parameters leaves the length to be inferred from the value.
        cmd.Parameters.Add("@Fl_IssRetido", SqlDbType.VarChar, 0, "Fl_IssRetido")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.VarChar, 0, "Ic_Sincronizado")
        cmd.Parameters.Add("@Nm_Fantasia", SqlDbType.VarChar, 45, "Nm_Fantasia")
        cmd.Parameters.Add("@Nm_Filiacao", SqlDbType.VarChar, 60, "Nm_Filiacao")
        cmd.Parameters.Add("@Nm_Pessoa", SqlDbType.VarChar, 100, "Nm_Pessoa")
        cmd.Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
        cmd.Parameters.Add("@No_Imovel", SqlDbType.Int, 10, "No_Imovel")
        cmd.Parameters.Add("@No_ImovelCob", SqlDbType.Int, 10, "No_ImovelCob")
        cmd.Parameters.Add("@No_TipoPessoa", SqlDbType.Int, 10, "No_TipoPessoa")
        cmd.Parameters.Add("@Nm_Logradouro", SqlDbType.VarChar, 100, "Nm_Logradouro")
        cmd.Parameters.Add("@Nm_LogradouroCob", SqlDbType.VarChar, 100, "Nm_LogradouroCob")
        cmd.Parameters.Add("@Ds_PontoDeReferencia", SqlDbType.VarChar, 300, "Ds_PontoDeReferencia")
        ' The Image parameter is limited to 3000000 bytes.
        cmd.Parameters.Add("@Im_Pessoa", SqlDbType.Image, 3000000, "Im_Pessoa")

        ' The command is returned without values.
        Return cmd

    End Function

    ''' <summary>
    ''' Declares the same parameter list as the Pessoa insert builder, on the UPDATE text. It must
    ''' match _alterarPessoa's fill block name for name.
    ''' </summary>
    Private Function _consultarPessoaComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        'Monta SQL
        Dim sql As String = ClienteDALSQL._consultarPessoaSQLUpdate()

        'Cria comando
        Dim cmd As New SqlCommand(sql, CType(conexao, SqlClient.SqlConnection))

        'Cria parâmetros
        cmd.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
        cmd.Parameters.Add("@Cd_Bairro", SqlDbType.Int, 10, "Cd_Bairro")
        cmd.Parameters.Add("@Cd_BairroCob", SqlDbType.Int, 10, "Cd_BairroCob")
        cmd.Parameters.Add("@Cd_CgcCpf", SqlDbType.VarChar, 18, "Cd_CgcCpf")
        cmd.Parameters.Add("@Cd_Cidade", SqlDbType.Int, 10, "Cd_Cidade")
        cmd.Parameters.Add("@Cd_CidadeCob", SqlDbType.Int, 10, "Cd_CidadeCob")
        cmd.Parameters.Add("@Cd_Ep", SqlDbType.VarChar, 9, "Cd_Ep")
        cmd.Parameters.Add("@Cd_EpCob", SqlDbType.VarChar, 9, "Cd_EpCob")
        cmd.Parameters.Add("@Cd_IEstRg", SqlDbType.VarChar, 25, "Cd_IEstRg")
        cmd.Parameters.Add("@Cd_IMunicipal", SqlDbType.VarChar, 14, "Cd_IMunicipal")
        cmd.Parameters.Add("@Cd_TipoLogradouro", SqlDbType.Int, 10, "Cd_TipoLogradouro")
        cmd.Parameters.Add("@Cd_TipoLogradouroCob", SqlDbType.Int, 10, "Cd_TipoLogradouroCob")
        cmd.Parameters.Add("@Cd_Telefone", SqlDbType.VarChar, 59, "Cd_Telefone")
        cmd.Parameters.Add("@Cd_UF", SqlDbType.Int, 10, "Cd_UF")
        cmd.Parameters.Add("@Cd_UfCob", SqlDbType.Int, 10, "Cd_UfCob")
        cmd.Parameters.Add("@Ds_Complemento", SqlDbType.VarChar, 60, "Ds_Complemento")
        cmd.Parameters.Add("@Ds_ComplementoCob", SqlDbType.VarChar, 60, "Ds_ComplementoCob")
        cmd.Parameters.Add("@Dt_FundNasc", SqlDbType.DateTime, 10, "Dt_FundNasc")
        cmd.Parameters.Add("@Dt_Inclusao", SqlDbType.DateTime, 10, "Dt_Inclusao")
        cmd.Parameters.Add("@Fl_IssRetido", SqlDbType.VarChar, 0, "Fl_IssRetido")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.VarChar, 0, "Ic_Sincronizado")
        cmd.Parameters.Add("@Nm_Fantasia", SqlDbType.VarChar, 45, "Nm_Fantasia")
        cmd.Parameters.Add("@Nm_Filiacao", SqlDbType.VarChar, 60, "Nm_Filiacao")
        cmd.Parameters.Add("@Nm_Pessoa", SqlDbType.VarChar, 100, "Nm_Pessoa")
        cmd.Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
        cmd.Parameters.Add("@No_Imovel", SqlDbType.Int, 10, "No_Imovel")
        cmd.Parameters.Add("@No_ImovelCob", SqlDbType.Int, 10, "No_ImovelCob")
        cmd.Parameters.Add("@No_TipoPessoa", SqlDbType.Int, 10, "No_TipoPessoa")
        cmd.Parameters.Add("@Nm_Logradouro", SqlDbType.VarChar, 100, "Nm_Logradouro")
        cmd.Parameters.Add("@Nm_LogradouroCob", SqlDbType.VarChar, 100, "Nm_LogradouroCob")
        cmd.Parameters.Add("@Ds_PontoDeReferencia", SqlDbType.VarChar, 300, "Ds_PontoDeReferencia")
        ' As on insert, the Image parameter is limited to 3000000 bytes.
        cmd.Parameters.Add("@Im_Pessoa", SqlDbType.Image, 3000000, "Im_Pessoa")

        ' The command is returned without values.
        Return cmd

    End Function

    Private Function _consultarPessoaComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdPessoa As Integer) As System.Data.Common.DbCommand

        'Monta SQL
        Dim sql As String = ClienteDALSQL._consultarPessoaSQLDelete()

        'Cria comando
        Dim cmd As New SqlCommand(sql, CType(conexao, SqlClient.SqlConnection))

        'Cria parâmetros
        cmd.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")

        ' The command is returned unexecuted.
        Return cmd

    End Function

#End Region

End Class
