' Reads and writes product rows in SQL Server on behalf of IProdutoDAL. Each method gets its
' statement text from ProdutoDALSQL and builds a SqlCommand on the connection held by
' BancoDeDados. It then fills named parameters and runs the command as a reader, a scalar or a
' non-query. Many optional arguments become parameters only when they differ from a "not given"
' value (0, String.Empty, -1, False or DateTime.MinValue), so for the same arguments the SQL text
' and the parameter set must agree. Insert and update share a parameter layout declared in private
' helpers, which _incluir and _alterar fill from a ProdutoBO, with "no value" mapped to DBNull.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

''' <summary>
''' The interface members are implemented as Private methods, so outside code reaches them only
''' through an IProdutoDAL reference and never through a ProdutoDALSqlServer variable. No field is
''' kept, so calls do not share state beyond the connection that the caller passes in.
''' </summary>
Public Class ProdutoDALSqlServer
    Implements IProdutoDAL

#Region "Métodos Implementados"

    ''' <summary>
    ''' Consulta do Produto
    ''' </summary>
    ''' <param name="BDados"></param>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="CdProduto"></param>
    ''' <param name="CdGrupoProduto"></param>
    ''' <param name="NmProduto"></param>
    ''' <param name="NoTipo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function _consultar(ByRef BDados As BancoDeDados,
                                           Optional ByVal CdPessoaUsuaria As Integer = 0,
                                           Optional ByVal CdProduto As Integer = 0,
                                           Optional ByVal CdGrupoProduto As Integer = 0,
                                           Optional ByVal CdCodBarras As String = "",
                                           Optional ByVal NmProduto As String = "",
                                           Optional ByVal NoTipo As Integer = 0,
                                           Optional ByVal FlVendBomba As Integer = -1,
                                           Optional ByVal IcAtivo As Integer = -1,
                                           Optional ByVal DsGTIN As String = "",
                                           Optional ByVal IcProdutoParaRevenda As Boolean = False,
                                           Optional ByVal NmCampoParaOrdernar As String = ""
                                           ) As Common.DbDataReader Implements IProdutoDAL._consultar
        '
        ' -- Obtém SQL Select
        ' --
        Dim SQLSelect As String = ProdutoDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdProduto, CdGrupoProduto, CdCodBarras, NmProduto, NoTipo, FlVendBomba, IcAtivo, DsGTIN, IcProdutoParaRevenda, NmCampoParaOrdernar)
        '
        ' -- Cria comando
        ' --
        Dim comando As New SqlClient.SqlCommand(SQLSelect, BDados.Conexao)
        '
        ' -- Preeche parâmetro
        ' --
        If CdPessoaUsuaria <> 0 Then
            ' Each filter follows the same pattern: its @ parameter is added only when the
            ' argument differs from its "not given" value, which is 0 for codes and String.Empty
            ' for text. The same arguments went to _consultarSQLSelect, so every @ name that text
            ' references must be added here under the same condition, or SQL Server rejects the
            ' undeclared variable. Example: CdProduto = 0 and CdGrupoProduto = 7 adds only
            ' @CdGrupoProduto = 7, plus @CdPessoaUsuaria when that is nonzero.
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdGrupoProduto <> 0 Then
            With comando
                .Parameters.Add("@CdGrupoProduto", SqlDbType.Int)
                .Parameters("@CdGrupoProduto").Value = CdGrupoProduto
            End With
        End If
        If CdProduto <> 0 Then
            With comando
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If
        ' VB string equality treats Nothing as equal to String.Empty, so passing Nothing for
        ' CdCodBarras, NmProduto or DsGTIN also leaves the parameter out. These VarChar parameters
        ' are added without a size, so SqlClient takes the size from the value itself.
        If CdCodBarras <> String.Empty Then
            With comando
                .Parameters.Add("@CdCodBarras", SqlDbType.VarChar)
                .Parameters("@CdCodBarras").Value = CdCodBarras
            End With
        End If
        If NmProduto <> String.Empty Then
            With comando
                .Parameters.Add("@NmProduto", SqlDbType.VarChar)
                .Parameters("@NmProduto").Value = NmProduto
            End With
        End If
        If NoTipo <> 0 Then
            With comando
                .Parameters.Add("@NoTipo", SqlDbType.Int)
                .Parameters("@NoTipo").Value = NoTipo
            End With
        End If
        ' FlVendBomba and IcAtivo use -1 as "not given" instead of 0, because 0 is a real filter
        ' value for them. IcAtivo = 0 adds @IcAtivo = 0, while IcAtivo = -1 adds nothing.
        ' IcProdutoParaRevenda and NmCampoParaOrdernar never become parameters; they only shape
        ' the text returned by the builder.
        If FlVendBomba <> -1 Then
            With comando
                .Parameters.Add("@FlVendBomba", SqlDbType.Int)
                .Parameters("@FlVendBomba").Value = FlVendBomba
            End With
        End If
        If IcAtivo <> -1 Then
            With comando
                .Parameters.Add("@IcAtivo", SqlDbType.Int)
                .Parameters("@IcAtivo").Value = IcAtivo
            End With
        End If
        If DsGTIN <> String.Empty Then
            With comando
                .Parameters.Add("@DsGTIN", SqlDbType.VarChar)
                .Parameters("@DsGTIN").Value = DsGTIN
            End With
        End If
        ' --
        ' -- Executa comando
        ' --
        Try
            ' The reader is returned open on BDados.Conexao and the command is not disposed here,
            ' so the caller owns the reader and must close it. Until it is closed, the same
            ' SqlConnection cannot run another command unless MARS is enabled on it. The
            ' connection must already be open, or ExecuteReader throws.
            Return comando.ExecuteReader
        Catch ex As SqlException
            ' A SqlException is wrapped in ExecuteSqlException, with the message built by
            ' Conversor.ParaString.MergeSqlEParametro from the command and the exception. The
            ' original exception is kept as the inner exception. Every execution in this class
            ' uses this same wrapping.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            ' Any other exception leaves through this branch without being wrapped, for example
            ' the InvalidOperationException raised when the connection is closed.
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Obter o registro
    ''' </summary>
    ''' <param name="BDados"></param>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="CdProduto"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function _obter(ByRef BDados As BancoDeDados,
                                           ByRef CdPessoaUsuaria As Integer,
                                           ByRef CdProduto As Integer
                                           ) As Common.DbDataReader Implements IProdutoDAL._obter
        '
        ' -- Obtém SQL Select
        ' --
        Dim SQLSelect As String = ProdutoDALSQL._obterSQLSelect(CdPessoaUsuaria, CdProduto)
        '
        ' -- Cria comando
        ' --
        Dim comando As New SqlClient.SqlCommand(SQLSelect, BDados.Conexao)
        '
        ' -- Preeche parâmetro
        ' --
        If CdPessoaUsuaria <> 0 Then
            ' The rule is the same as in _consultar: each key is sent only when nonzero, so
            ' _obterSQLSelect must reference @CdPessoaUsuaria or @CdProduto only for nonzero
            ' arguments. The arguments are declared ByRef but are only read.
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdProduto <> 0 Then
            With comando
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If
        ' --
        ' -- Executa comando
        ' --
        Try
            ' When no product matches, the result is an empty reader rather than Nothing; the
            ' caller still owns it and must close it.
            Return comando.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one product from ProdutoBO. The command comes from _consultarComandoIncluir with
    ''' every parameter already declared, so this method only assigns values by name, and the
    ''' collection indexer throws for any name the helper did not declare. _alterar repeats the same
    ''' value mapping, so the two methods must be changed together.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados,
                            ByRef ProdutoBO As ProdutoBO
                            ) Implements IProdutoDAL._incluir
        With BDados
            '
            ' -- Cria comando
            ' --
            Dim comando As Common.DbCommand = _consultarComandoIncluir(.Conexao)
            '
            ' -- Preeche parâmetros
            ' --
            With ProdutoBO
                ' Four kinds of test decide between a value and DBNull, depending on the property:
                ' Is Nothing, the value itself used as the condition, IsDBNull, and explicit <> 0
                ' or <> String.Empty. They treat zero and empty differently. Here only Nothing
                ' becomes NULL, so CdCEST = "" is sent as an empty string.
                If Not .CdCEST Is Nothing Then
                    comando.Parameters("@Cd_CEST").Value = .CdCEST
                Else
                    comando.Parameters("@Cd_CEST").Value = DBNull.Value
                End If
                ' The property itself is the If condition, so VB converts it to Boolean; for a
                ' number, any nonzero value is True. Example: CdContaMargemContribuicao = 12 sends
                ' 12, while 0 stores NULL. The same rule applies to CdGrupoNBM, CdGrupoProduto,
                ' CdGrupoTributacaoPIS, CdNatureza, CdPessoaUsuaria, CdProduto, CdProdutoANP,
                ' CdProdutoSEF, CdGrupoProdutoTef, TxBaseCalculo, TxIcms and
                ' VlCredIcmsMedioInicial.
                If .CdContaMargemContribuicao Then
                    comando.Parameters("@Cd_ContaMargemContribuicao").Value = .CdContaMargemContribuicao
                Else
                    comando.Parameters("@Cd_ContaMargemContribuicao").Value = DBNull.Value
                End If
                If .CdGrupoNBM Then
                    comando.Parameters("@Cd_GrupoNBM").Value = .CdGrupoNBM
                Else
                    comando.Parameters("@Cd_GrupoNBM").Value = DBNull.Value
                End If
                If .CdGrupoProduto Then
                    comando.Parameters("@Cd_GrupoProduto").Value = .CdGrupoProduto
                Else
                    comando.Parameters("@Cd_GrupoProduto").Value = DBNull.Value
                End If
                If .CdGrupoTributacaoPIS Then
                    comando.Parameters("@Cd_GrupoTributacaoPIS").Value = .CdGrupoTributacaoPIS
                Else
                    comando.Parameters("@Cd_GrupoTributacaoPIS").Value = DBNull.Value
                End If
                If .CdNatureza Then
                    comando.Parameters("@Cd_Natureza").Value = .CdNatureza
                Else
                    comando.Parameters("@Cd_Natureza").Value = DBNull.Value
                End If
                If Not .CdOrigem Is Nothing Then
                    comando.Parameters("@Cd_Origem").Value = .CdOrigem
                Else
                    comando.Parameters("@Cd_Origem").Value = DBNull.Value
                End If
                ' The keys go through the same nonzero test as the other codes, so a BO with
                ' CdProduto = 0 sends @Cd_Produto as NULL rather than 0.
                If .CdPessoaUsuaria Then
                    comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    comando.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
                End If
                If .CdProduto Then
                    comando.Parameters("@Cd_Produto").Value = .CdProduto
                Else
                    comando.Parameters("@Cd_Produto").Value = DBNull.Value
                End If
                If .CdProdutoANP Then
                    comando.Parameters("@Cd_ProdutoANP").Value = .CdProdutoANP
                Else
                    comando.Parameters("@Cd_ProdutoANP").Value = DBNull.Value
                End If
                If .CdProdutoSEF Then
                    comando.Parameters("@Cd_ProdutoSEF").Value = .CdProdutoSEF
                Else
                    comando.Parameters("@Cd_ProdutoSEF").Value = DBNull.Value
                End If
                ' CdUnidade is compared with String.Empty, and VB string equality treats Nothing
                ' as empty, so both Nothing and "" store NULL. CdCEST behaves differently: there
                ' "" is kept.
                If .CdUnidade <> String.Empty Then
                    comando.Parameters("@Cd_Unidade").Value = .CdUnidade
                Else
                    comando.Parameters("@Cd_Unidade").Value = DBNull.Value
                End If
                If Not .DsCalculoValorTotal Is Nothing Then
                    comando.Parameters("@Ds_CalculoValorTotal").Value = .DsCalculoValorTotal
                Else
                    comando.Parameters("@Ds_CalculoValorTotal").Value = DBNull.Value
                End If
                If Not .DsClassificacaoFiscal Is Nothing Then
                    comando.Parameters("@Ds_ClassificacaoFiscal").Value = .DsClassificacaoFiscal
                Else
                    comando.Parameters("@Ds_ClassificacaoFiscal").Value = DBNull.Value
                End If
                If Not .DsSiglaProduto Is Nothing Then
                    comando.Parameters("@Ds_SiglaProduto").Value = .DsSiglaProduto
                Else
                    comando.Parameters("@Ds_SiglaProduto").Value = DBNull.Value
                End If
                ' IsDBNull is True only for DBNull.Value, so any ordinary value is sent as it is,
                ' including 0 or False. Example: FlComplemento = 0 sends 0, not NULL. The flag, No
                ' and Qt properties tested below with IsDBNull follow this rule, as do
                ' VlCustoMedio, VlPresIcms and IcSemGTIN.
                If Not IsDBNull(.FlComplemento) Then
                    comando.Parameters("@Fl_Complemento").Value = .FlComplemento
                Else
                    comando.Parameters("@Fl_Complemento").Value = DBNull.Value
                End If
                If Not IsDBNull(.FlVendBomba) Then
                    comando.Parameters("@Fl_VendBomba").Value = .FlVendBomba
                Else
                    comando.Parameters("@Fl_VendBomba").Value = DBNull.Value
                End If
                If Not IsDBNull(.IcAtivo) Then
                    comando.Parameters("@Ic_Ativo").Value = .IcAtivo
                Else
                    comando.Parameters("@Ic_Ativo").Value = DBNull.Value
                End If
                If Not IsDBNull(.IcPermitidoVenderFracaoDeUnidade) Then
                    comando.Parameters("@Ic_PermitidoVenderFracaoDeUnidade").Value = .IcPermitidoVenderFracaoDeUnidade
                Else
                    comando.Parameters("@Ic_PermitidoVenderFracaoDeUnidade").Value = DBNull.Value
                End If
                If Not IsDBNull(.IcSincronizado) Then
                    comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    comando.Parameters("@Ic_Sincronizado").Value = DBNull.Value
                End If
                ' NmProduto is tested only against Nothing, so an empty name is stored as "" and
                ' not as NULL. Its parameter is declared VarChar 120, so a longer name is cut to
                ' 120 characters when sent.
                If Not .NmProduto Is Nothing Then
                    comando.Parameters("@Nm_Produto").Value = .NmProduto
                Else
                    comando.Parameters("@Nm_Produto").Value = DBNull.Value
                End If
                If Not IsDBNull(.NoCalculoValorTotal) Then
                    comando.Parameters("@No_CalculoValorTotal").Value = .NoCalculoValorTotal
                Else
                    comando.Parameters("@No_CalculoValorTotal").Value = DBNull.Value
                End If
                If Not IsDBNull(.NoChecksumPAF) Then
                    comando.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF
                Else
                    comando.Parameters("@No_ChecksumPAF").Value = DBNull.Value
                End If
                If Not .NoPresIcms Is Nothing Then
                    comando.Parameters("@No_PresIcms").Value = .NoPresIcms
                Else
                    comando.Parameters("@No_PresIcms").Value = DBNull.Value
                End If
                If Not .NoSitTributaria Is Nothing Then
                    comando.Parameters("@No_SitTributaria").Value = .NoSitTributaria
                Else
                    comando.Parameters("@No_SitTributaria").Value = DBNull.Value
                End If
                If Not IsDBNull(.NoTipo) Then
                    comando.Parameters("@No_Tipo").Value = .NoTipo
                Else
                    comando.Parameters("@No_Tipo").Value = DBNull.Value
                End If
                If Not IsDBNull(.NoTipoProducao) Then
                    comando.Parameters("@No_TipoProducao").Value = .NoTipoProducao
                Else
                    comando.Parameters("@No_TipoProducao").Value = DBNull.Value
                End If
                If Not .NoTribIcms Is Nothing Then
                    comando.Parameters("@No_TribIcms").Value = .NoTribIcms
                Else
                    comando.Parameters("@No_TribIcms").Value = DBNull.Value
                End If
                ' Quantities tested with IsDBNull keep zero: QtEstoque = 0 is stored as 0.
                ' QtEstoqueInicial is different; further down, 0 there becomes NULL.
                If Not IsDBNull(.QtDiferencaInventarioEstoque) Then
                    comando.Parameters("@Qt_DiferencaInventarioEstoque").Value = .QtDiferencaInventarioEstoque
                Else
                    comando.Parameters("@Qt_DiferencaInventarioEstoque").Value = DBNull.Value
                End If
                If Not IsDBNull(.QtEmitir) Then
                    comando.Parameters("@Qt_Emitir").Value = .QtEmitir
                Else
                    comando.Parameters("@Qt_Emitir").Value = DBNull.Value
                End If
                If Not IsDBNull(.QtEstoque) Then
                    comando.Parameters("@Qt_Estoque").Value = .QtEstoque
                Else
                    comando.Parameters("@Qt_Estoque").Value = DBNull.Value
                End If
                If Not IsDBNull(.QtEstoqueMinimo) Then
                    comando.Parameters("@Qt_EstoqueMinimo").Value = .QtEstoqueMinimo
                Else
                    comando.Parameters("@Qt_EstoqueMinimo").Value = DBNull.Value
                End If
                If Not IsDBNull(.QtSugestaoDeCompra) Then
                    comando.Parameters("@Qt_SugestaoDeCompra").Value = .QtSugestaoDeCompra
                Else
                    comando.Parameters("@Qt_SugestaoDeCompra").Value = DBNull.Value
                End If
                If Not IsDBNull(.QtVenda) Then
                    comando.Parameters("@Qt_Venda").Value = .QtVenda
                Else
                    comando.Parameters("@Qt_Venda").Value = DBNull.Value
                End If
                ' TxBaseCalculo and TxIcms are used directly as conditions, so any nonzero rate,
                ' even 0.5, is sent, and only an exact 0 becomes NULL.
                If .TxBaseCalculo Then
                    comando.Parameters("@Tx_BaseCalculo").Value = .TxBaseCalculo
                Else
                    comando.Parameters("@Tx_BaseCalculo").Value = DBNull.Value
                End If
                If .TxIcms Then
                    comando.Parameters("@Tx_Icms").Value = .TxIcms
                Else
                    comando.Parameters("@Tx_Icms").Value = DBNull.Value
                End If
                ' Explicit <> 0 gives the same result as using the number as a condition:
                ' TxIcmsStAnterior = 0 stores NULL, while 18 sends 18. The same holds for
                ' TxIcmsSub, VlBaseCalculoIcmsStAnterior and VlCredIcmsMedio.
                If .TxIcmsStAnterior <> 0 Then
                    comando.Parameters("@Tx_IcmsStAnterior").Value = .TxIcmsStAnterior
                Else
                    comando.Parameters("@Tx_IcmsStAnterior").Value = DBNull.Value
                End If
                If .TxIcmsSub <> 0 Then
                    comando.Parameters("@Tx_IcmsSub").Value = .TxIcmsSub
                Else
                    comando.Parameters("@Tx_IcmsSub").Value = DBNull.Value
                End If
                If .VlBaseCalculoIcmsStAnterior <> 0 Then
                    comando.Parameters("@Vl_BaseCalculoIcmsStAnterior").Value = .VlBaseCalculoIcmsStAnterior
                Else
                    comando.Parameters("@Vl_BaseCalculoIcmsStAnterior").Value = DBNull.Value
                End If
                If .VlCredIcmsMedio <> 0 Then
                    comando.Parameters("@Vl_CredIcmsMedio").Value = .VlCredIcmsMedio
                Else
                    comando.Parameters("@Vl_CredIcmsMedio").Value = DBNull.Value
                End If
                If .VlCredIcmsMedioInicial Then
                    comando.Parameters("@Vl_CredIcmsMedioInicial").Value = .VlCredIcmsMedioInicial
                Else
                    comando.Parameters("@Vl_CredIcmsMedioInicial").Value = DBNull.Value
                End If
                If Not IsDBNull(.VlCustoMedio) Then
                    comando.Parameters("@Vl_CustoMedio").Value = .VlCustoMedio
                Else
                    comando.Parameters("@Vl_CustoMedio").Value = DBNull.Value
                End If
                If Not IsDBNull(.VlPresIcms) Then
                    comando.Parameters("@Vl_PresIcms").Value = .VlPresIcms
                Else
                    comando.Parameters("@Vl_PresIcms").Value = DBNull.Value
                End If
                If Not IsDBNull(.IcSemGTIN) Then
                    comando.Parameters("@Ic_SemGTIN").Value = .IcSemGTIN
                Else
                    comando.Parameters("@Ic_SemGTIN").Value = DBNull.Value
                End If
                ' ImProduto is passed as the Image parameter declared with size 3000000 in
                ' _consultarComandoIncluir; Nothing stores NULL.
                If Not .ImProduto Is Nothing Then
                    comando.Parameters("@Im_Produto").Value = .ImProduto
                Else
                    comando.Parameters("@Im_Produto").Value = DBNull.Value
                End If
                ' VlUltimoCusto, QtEstoqueInicial and VlCustoMedioInicial store NULL for 0.
                ' Example: QtEstoqueInicial = 0 writes NULL, while QtEstoque = 0 above writes 0.
                If .VlUltimoCusto <> 0 Then
                    comando.Parameters("@Vl_UltimoCusto").Value = .VlUltimoCusto
                Else
                    comando.Parameters("@Vl_UltimoCusto").Value = DBNull.Value
                End If
                If .QtEstoqueInicial <> 0 Then
                    comando.Parameters("@Qt_EstoqueInicial").Value = .QtEstoqueInicial
                Else
                    comando.Parameters("@Qt_EstoqueInicial").Value = DBNull.Value
                End If
                If (.VlCustoMedioInicial <> 0) Then
                    comando.Parameters("@Vl_CustoMedioInicial").Value = .VlCustoMedioInicial
                Else
                    comando.Parameters("@Vl_CustoMedioInicial").Value = DBNull.Value
                End If
                If .CdGrupoProdutoTef Then
                    comando.Parameters("@Cd_GrupoProdutoTef").Value = .CdGrupoProdutoTef
                Else
                    comando.Parameters("@Cd_GrupoProdutoTef").Value = DBNull.Value
                End If
            End With
            '
            ' -- Executa comando
            ' --
            Try
                ' The affected-row count returned by ExecuteNonQuery is not read, so only SQL
                ' errors surface from here, wrapped as ExecuteSqlException.
                comando.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    Private Sub _alterar(ByRef BDados As BancoDeDados,
                            ByRef ProdutoBO As ProdutoBO
                            ) Implements IProdutoDAL._alterar
        With BDados
            '
            ' -- Cria comando
            ' --
            Dim comando As Common.DbCommand = _consultarComandoAtualizar(.Conexao)
            '
            ' -- Preeche parâmetros
            ' --
            With ProdutoBO
                ' A value rule changed here must also change in _incluir, or insert and update
                ' will store the same BO differently. For example, in both methods CdCEST = "" is
                ' kept as "", while CdUnidade = "" becomes NULL.
                If Not .CdCEST Is Nothing Then
                    comando.Parameters("@Cd_CEST").Value = .CdCEST
                Else
                    comando.Parameters("@Cd_CEST").Value = DBNull.Value
                End If
                If .CdContaMargemContribuicao Then
                    comando.Parameters("@Cd_ContaMargemContribuicao").Value = .CdContaMargemContribuicao
                Else
                    comando.Parameters("@Cd_ContaMargemContribuicao").Value = DBNull.Value
                End If
                If .CdGrupoNBM Then
                    comando.Parameters("@Cd_GrupoNBM").Value = .CdGrupoNBM
                Else
                    comando.Parameters("@Cd_GrupoNBM").Value = DBNull.Value
                End If
                If .CdGrupoProduto Then
                    comando.Parameters("@Cd_GrupoProduto").Value = .CdGrupoProduto
                Else
                    comando.Parameters("@Cd_GrupoProduto").Value = DBNull.Value
                End If
                If .CdGrupoTributacaoPIS Then
                    comando.Parameters("@Cd_GrupoTributacaoPIS").Value = .CdGrupoTributacaoPIS
                Else
                    comando.Parameters("@Cd_GrupoTributacaoPIS").Value = DBNull.Value
                End If
                If .CdNatureza Then
                    comando.Parameters("@Cd_Natureza").Value = .CdNatureza
                Else
                    comando.Parameters("@Cd_Natureza").Value = DBNull.Value
                End If
                If Not .CdOrigem Is Nothing Then
                    comando.Parameters("@Cd_Origem").Value = .CdOrigem
                Else
                    comando.Parameters("@Cd_Origem").Value = DBNull.Value
                End If
                If .CdPessoaUsuaria Then
                    comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    comando.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
                End If
                ' The keys use the same nonzero test as in _incluir, so CdProduto = 0 is sent as
                ' NULL.
                If .CdProduto Then
                    comando.Parameters("@Cd_Produto").Value = .CdProduto
                Else
                    comando.Parameters("@Cd_Produto").Value = DBNull.Value
                End If
                If .CdProdutoANP Then
                    comando.Parameters("@Cd_ProdutoANP").Value = .CdProdutoANP
                Else
                    comando.Parameters("@Cd_ProdutoANP").Value = DBNull.Value
                End If
                If .CdProdutoSEF Then
                    comando.Parameters("@Cd_ProdutoSEF").Value = .CdProdutoSEF
                Else
                    comando.Parameters("@Cd_ProdutoSEF").Value = DBNull.Value
                End If
                If .CdUnidade <> String.Empty Then
                    comando.Parameters("@Cd_Unidade").Value = .CdUnidade
                Else
                    comando.Parameters("@Cd_Unidade").Value = DBNull.Value
                End If
                If Not .DsCalculoValorTotal Is Nothing Then
                    comando.Parameters("@Ds_CalculoValorTotal").Value = .DsCalculoValorTotal
                Else
                    comando.Parameters("@Ds_CalculoValorTotal").Value = DBNull.Value
                End If
                If Not .DsClassificacaoFiscal Is Nothing Then
                    comando.Parameters("@Ds_ClassificacaoFiscal").Value = .DsClassificacaoFiscal
                Else
                    comando.Parameters("@Ds_ClassificacaoFiscal").Value = DBNull.Value
                End If
                If Not .DsSiglaProduto Is Nothing Then
                    comando.Parameters("@Ds_SiglaProduto").Value = .DsSiglaProduto
                Else
                    comando.Parameters("@Ds_SiglaProduto").Value = DBNull.Value
                End If
                If Not IsDBNull(.FlComplemento) Then
                    comando.Parameters("@Fl_Complemento").Value = .FlComplemento
                Else
                    comando.Parameters("@Fl_Complemento").Value = DBNull.Value
                End If
                If Not IsDBNull(.FlVendBomba) Then
                    comando.Parameters("@Fl_VendBomba").Value = .FlVendBomba
                Else
                    comando.Parameters("@Fl_VendBomba").Value = DBNull.Value
                End If
                If Not IsDBNull(.IcAtivo) Then
                    comando.Parameters("@Ic_Ativo").Value = .IcAtivo
                Else
                    comando.Parameters("@Ic_Ativo").Value = DBNull.Value
                End If
                If Not IsDBNull(.IcPermitidoVenderFracaoDeUnidade) Then
                    comando.Parameters("@Ic_PermitidoVenderFracaoDeUnidade").Value = .IcPermitidoVenderFracaoDeUnidade
                Else
                    comando.Parameters("@Ic_PermitidoVenderFracaoDeUnidade").Value = DBNull.Value
                End If
                If Not IsDBNull(.IcSincronizado) Then
                    comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    comando.Parameters("@Ic_Sincronizado").Value = DBNull.Value
                End If
                If Not .NmProduto Is Nothing Then
                    comando.Parameters("@Nm_Produto").Value = .NmProduto
                Else
                    comando.Parameters("@Nm_Produto").Value = DBNull.Value
                End If
                If Not IsDBNull(.NoCalculoValorTotal) Then
                    comando.Parameters("@No_CalculoValorTotal").Value = .NoCalculoValorTotal
                Else
                    comando.Parameters("@No_CalculoValorTotal").Value = DBNull.Value
                End If
                If Not IsDBNull(.NoChecksumPAF) Then
                    comando.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF
                Else
                    comando.Parameters("@No_ChecksumPAF").Value = DBNull.Value
                End If
                If Not .NoPresIcms Is Nothing Then
                    comando.Parameters("@No_PresIcms").Value = .NoPresIcms
                Else
                    comando.Parameters("@No_PresIcms").Value = DBNull.Value
                End If
                If Not .NoSitTributaria Is Nothing Then
                    comando.Parameters("@No_SitTributaria").Value = .NoSitTributaria
                Else
                    comando.Parameters("@No_SitTributaria").Value = DBNull.Value
                End If
                If Not IsDBNull(.NoTipo) Then
                    comando.Parameters("@No_Tipo").Value = .NoTipo
                Else
                    comando.Parameters("@No_Tipo").Value = DBNull.Value
                End If
                If Not IsDBNull(.NoTipoProducao) Then
                    comando.Parameters("@No_TipoProducao").Value = .NoTipoProducao
                Else
                    comando.Parameters("@No_TipoProducao").Value = DBNull.Value
                End If
                If Not .NoTribIcms Is Nothing Then
                    comando.Parameters("@No_TribIcms").Value = .NoTribIcms
                Else
                    comando.Parameters("@No_TribIcms").Value = DBNull.Value
                End If
                If Not IsDBNull(.QtDiferencaInventarioEstoque) Then
                    comando.Parameters("@Qt_DiferencaInventarioEstoque").Value = .QtDiferencaInventarioEstoque
                Else
                    comando.Parameters("@Qt_DiferencaInventarioEstoque").Value = DBNull.Value
                End If
                If Not IsDBNull(.QtEmitir) Then
                    comando.Parameters("@Qt_Emitir").Value = .QtEmitir
                Else
                    comando.Parameters("@Qt_Emitir").Value = DBNull.Value
                End If
                If Not IsDBNull(.QtEstoque) Then
                    comando.Parameters("@Qt_Estoque").Value = .QtEstoque
                Else
                    comando.Parameters("@Qt_Estoque").Value = DBNull.Value
                End If
                If Not IsDBNull(.QtEstoqueMinimo) Then
                    comando.Parameters("@Qt_EstoqueMinimo").Value = .QtEstoqueMinimo
                Else
                    comando.Parameters("@Qt_EstoqueMinimo").Value = DBNull.Value
                End If
                If Not IsDBNull(.QtSugestaoDeCompra) Then
                    comando.Parameters("@Qt_SugestaoDeCompra").Value = .QtSugestaoDeCompra
                Else
                    comando.Parameters("@Qt_SugestaoDeCompra").Value = DBNull.Value
                End If
                If Not IsDBNull(.QtVenda) Then
                    comando.Parameters("@Qt_Venda").Value = .QtVenda
                Else
                    comando.Parameters("@Qt_Venda").Value = DBNull.Value
                End If
                If .TxBaseCalculo Then
                    comando.Parameters("@Tx_BaseCalculo").Value = .TxBaseCalculo
                Else
                    comando.Parameters("@Tx_BaseCalculo").Value = DBNull.Value
                End If
                If .TxIcms Then
                    comando.Parameters("@Tx_Icms").Value = .TxIcms
                Else
                    comando.Parameters("@Tx_Icms").Value = DBNull.Value
                End If
                If .TxIcmsStAnterior <> 0 Then
                    comando.Parameters("@Tx_IcmsStAnterior").Value = .TxIcmsStAnterior
                Else
                    comando.Parameters("@Tx_IcmsStAnterior").Value = DBNull.Value
                End If
                If .TxIcmsSub <> 0 Then
                    comando.Parameters("@Tx_IcmsSub").Value = .TxIcmsSub
                Else
                    comando.Parameters("@Tx_IcmsSub").Value = DBNull.Value
                End If
                If .VlBaseCalculoIcmsStAnterior <> 0 Then
                    comando.Parameters("@Vl_BaseCalculoIcmsStAnterior").Value = .VlBaseCalculoIcmsStAnterior
                Else
                    comando.Parameters("@Vl_BaseCalculoIcmsStAnterior").Value = DBNull.Value
                End If
                If .VlCredIcmsMedio <> 0 Then
                    comando.Parameters("@Vl_CredIcmsMedio").Value = .VlCredIcmsMedio
                Else
                    comando.Parameters("@Vl_CredIcmsMedio").Value = DBNull.Value
                End If
                If .VlCredIcmsMedioInicial Then
                    comando.Parameters("@Vl_CredIcmsMedioInicial").Value = .VlCredIcmsMedioInicial
                Else
                    comando.Parameters("@Vl_CredIcmsMedioInicial").Value = DBNull.Value
                End If
                If Not IsDBNull(.VlCustoMedio) Then
                    comando.Parameters("@Vl_CustoMedio").Value = .VlCustoMedio
                Else
                    comando.Parameters("@Vl_CustoMedio").Value = DBNull.Value
                End If
                If Not IsDBNull(.VlPresIcms) Then
                    comando.Parameters("@Vl_PresIcms").Value = .VlPresIcms
                Else
                    comando.Parameters("@Vl_PresIcms").Value = DBNull.Value
                End If
                If Not IsDBNull(.IcSemGTIN) Then
                    comando.Parameters("@Ic_SemGTIN").Value = .IcSemGTIN
                Else
                    comando.Parameters("@Ic_SemGTIN").Value = DBNull.Value
                End If
                If Not .ImProduto Is Nothing Then
                    comando.Parameters("@Im_Produto").Value = .ImProduto
                Else
                    comando.Parameters("@Im_Produto").Value = DBNull.Value
                End If
                If .VlUltimoCusto <> 0 Then
                    comando.Parameters("@Vl_UltimoCusto").Value = .VlUltimoCusto
                Else
                    comando.Parameters("@Vl_UltimoCusto").Value = DBNull.Value
                End If
                If .QtEstoqueInicial <> 0 Then
                    comando.Parameters("@Qt_EstoqueInicial").Value = .QtEstoqueInicial
                Else
                    comando.Parameters("@Qt_EstoqueInicial").Value = DBNull.Value
                End If
                If (.VlCustoMedioInicial <> 0) Then
                    comando.Parameters("@Vl_CustoMedioInicial").Value = .VlCustoMedioInicial
                Else
                    comando.Parameters("@Vl_CustoMedioInicial").Value = DBNull.Value
                End If
                If .CdGrupoProdutoTef Then
                    comando.Parameters("@Cd_GrupoProdutoTef").Value = .CdGrupoProdutoTef
                Else
                    comando.Parameters("@Cd_GrupoProdutoTef").Value = DBNull.Value
                End If
            End With
            '
            ' -- Executa comando
            ' --
            Try
                ' The affected-row count is not checked, so an update whose keys match no row
                ' returns normally.
                comando.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Excluir o registro
    ''' </summary>
    ''' <param name="BDados"></param>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="CdProduto"></param>
    ''' <remarks></remarks>
    Private Sub _excluir(ByRef BDados As BancoDeDados,
                            ByRef CdPessoaUsuaria As Integer,
                            ByRef CdProduto As Integer
                            ) Implements IProdutoDAL._excluir
        ' Deletes one product by its two keys. It follows the same steps as the other writers:
        ' build the command, set values, execute.
        With BDados
            '
            ' -- Cria comando
            ' --
            Dim comando As Common.DbCommand
            ' The helper declares @Cd_PessoaUsuaria and @Cd_Produto; their values are assigned
            ' right below.
            comando = _consultarComandoExcluir(.Conexao, CdPessoaUsuaria, CdProduto)
            '
            ' -- Preeche parâmetros
            ' --
            With comando
                ' Both keys are always sent, zero included, unlike the select methods, which leave
                ' out a zero key. Example: CdPessoaUsuaria = 3 and CdProduto = 0 sends both 3 and
                ' 0.
                .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
                .Parameters("@Cd_Produto").Value = CdProduto
            End With
            '
            ' -- Executa comando
            ' --
            Try
                ' The deleted-row count is not read, so deleting a product that does not exist
                ' completes without error.
                comando.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Verificar se o registro existe na base de dados
    ''' </summary>
    ''' <param name="BDados"></param>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="CdProduto"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function _existe(ByRef BDados As BancoDeDados,
                                           ByRef CdPessoaUsuaria As Integer,
                                           ByRef CdProduto As Integer
                                           ) As Boolean Implements IProdutoDAL._existe
        '
        ' -- Obtém SQL Select
        ' --
        Dim SQLSelect As String = ProdutoDALSQL._existeSQLSelect(CdPessoaUsuaria, CdProduto)
        '
        ' -- Cria comando
        ' --
        Dim comando As New SqlClient.SqlCommand(SQLSelect, BDados.Conexao)
        ' Holds the scalar result after VB's implicit conversion of the Object to String.
        Dim resultado As String
        '
        ' -- Preeche parâmetro
        ' --
        If CdPessoaUsuaria <> 0 Then
            ' Keys are added only when nonzero, matching what _existeSQLSelect was given for the
            ' same arguments.
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdProduto <> 0 Then
            With comando
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If
        ' --
        ' -- Executa comando
        ' --
        Try
            ' ExecuteScalar returns the first column of the first row, or Nothing when the query
            ' returns no row.
            resultado = comando.ExecuteScalar
            ' VB string equality treats Nothing as String.Empty, so no row gives False and any
            ' non-empty first value gives True. Example: a first column of 42 converts to "42" and
            ' returns True.
            If resultado = String.Empty Then
                Return False
            Else
                Return True
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Runs the parameterless scalar from _consultarSQLSelectIdentificador and returns it as an
    ''' Integer. The conversion is VB's implicit one, so with no row Nothing converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IProdutoDAL._consultarIdentificador
        '
        ' -- Obtém SQL Select
        ' --
        Dim SQLSelect As String = ProdutoDALSQL._consultarSQLSelectIdentificador()
        '
        ' -- Cria comando
        ' --
        Dim comando As New SqlClient.SqlCommand(SQLSelect, BDados.Conexao)
        '
        ' -- Executa comando
        ' --
        Try
            ' The Object result is narrowed to Integer here; a value outside the Integer range
            ' raises OverflowException, which leaves through the general Catch.
            Return comando.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns one product's stored checksum, or 0 when the query gives DBNull or no row.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Integer Implements IProdutoDAL._obterNoCheckSum
        '
        ' -- Obtém SQL Select
        ' --
        Dim SQLSelect As String = ProdutoDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdProduto)
        '
        ' -- Cria comando
        ' --
        Dim comando As New SqlClient.SqlCommand(SQLSelect, BDados.Conexao)
        '
        ' -- Preeche parâmetro
        ' --
        If CdPessoaUsuaria <> 0 Then
            ' Keys are sent only when nonzero, as in the other selects, so the text from
            ' _obterNoCheckSumSQLSelect must match that condition.
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdProduto <> 0 Then
            With comando
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If
        ' --
        ' -- Executa comando
        ' --
        Try
            ' The query runs here only to test for DBNull. It runs again on the next branch to
            ' fetch the value returned, so a non-null result costs two round trips.
            If IsDBNull(comando.ExecuteScalar()) Then
                Return 0
            Else
                ' The second result is converted to Integer implicitly. With no row, Nothing
                ' converts to 0, so a missing row and a NULL checksum both end as 0.
                Return comando.ExecuteScalar
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader typed as Object, so callers must cast it. CdCodBarras is an Integer
    ''' here and gets no parameter; it reaches the query only through SelectObterProdutoSQL.
    ''' </summary>
    Private Function _obterProduto(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0, Optional ByVal CdCodBarras As Integer = 0, Optional ByVal IcRestaurarDefaulSeNaoEcontrarRegistro As Boolean = False, Optional ByVal IcConsultaUltimoCusto As Boolean = True) As Object Implements IProdutoDAL._obterProduto
        '
        ' -- Obtém SQL Select
        ' --
        Dim SQLSelect As String = ProdutoDALSQL.SelectObterProdutoSQL(CdPessoaUsuaria, CdProduto, CdCodBarras, IcRestaurarDefaulSeNaoEcontrarRegistro, IcConsultaUltimoCusto)
        '
        ' -- Cria comando
        ' --
        Dim comando As New SqlClient.SqlCommand(SQLSelect, BDados.Conexao)
        '
        ' -- Preeche parâmetro
        ' --
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdProduto <> 0 Then
            With comando
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If
        ' Both flags are sent as Bit only when True; False adds nothing, so the builder text must
        ' not reference that @ name in that case. IcConsultaUltimoCusto defaults to True, so it is
        ' added unless the caller passes False.
        If IcRestaurarDefaulSeNaoEcontrarRegistro Then
            With comando
                .Parameters.Add("@Ic_RestaurarDefaulSeNaoEcontrarRegistro", SqlDbType.Bit)
                .Parameters("@Ic_RestaurarDefaulSeNaoEcontrarRegistro").Value = IcRestaurarDefaulSeNaoEcontrarRegistro
            End With
        End If
        If IcConsultaUltimoCusto Then
            With comando
                .Parameters.Add("@Ic_ConsultaUltimoCusto", SqlDbType.Bit)
                .Parameters("@Ic_ConsultaUltimoCusto").Value = IcConsultaUltimoCusto
            End With
        End If
        ' --
        ' -- Executa comando
        ' --
        Try
            ' The reader stays open on the shared connection; the caller must close it before
            ' running other commands on BDados.Conexao.
            Return comando.ExecuteReader

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the statement from _selectUpDateCheckSumDeRegistroPAFSQL for one product. Only the BO's
    ''' CdPessoaUsuaria and CdProduto are read.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef Produto As ProdutoBO) Implements IProdutoDAL._atualizarCheckSumDeRegistroPAF
        With BDados
            '
            ' -- Cria comando
            ' --
            Dim comando As Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(.Conexao)
            '
            ' -- Preeche parâmetros
            ' --
            With Produto
                ' Zero keys become DBNull through the nonzero test, as in _incluir.
                If .CdPessoaUsuaria Then
                    comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    comando.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
                End If
                If .CdProduto Then
                    comando.Parameters("@Cd_Produto").Value = .CdProduto
                Else
                    comando.Parameters("@Cd_Produto").Value = DBNull.Value
                End If
            End With
            ' --
            ' -- Executa comando
            ' --
            Try
                ' No row count is checked; success means only that SQL Server raised no error.
                comando.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Runs the statement from _selectUpDateCheckSumDeTabelaPAFSQL with no parameters, through the
    ''' command built by _obterComandoAtualizarCheckSumDeTabelaPAF.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IProdutoDAL._atualizarCheckSumDeTabelaPAF
        With BDados
            '
            ' -- Cria comando
            ' --
            Dim comando As Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(.Conexao)
            '
            ' -- Executa comando
            ' --
            Try
                ' Failures are wrapped in the same way as in the other writers.
                comando.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Returns True only when the scalar from _selectValidarCheckSumDeTabelaPAFSQL equals 0; any
    ''' other value gives False. Example: a result of 3 returns False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IProdutoDAL._validarCheckSumDeTabelaPAF
        '
        ' -- Obtém SQL Select
        ' --
        Dim SQLSelect As String = ProdutoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        '
        ' -- Cria comando
        ' --
        Dim comando As New SqlClient.SqlCommand(SQLSelect, BDados.Conexao)
        ' Starts as False so that every result other than 0 falls through to False.
        Dim ICValidaCheckSumDeTabelaPAF As Boolean = False
        '
        ' -- Executa comando
        ' --
        Try
            ' The Object result is compared with 0 using VB's late-bound equality, so numeric
            ' types other than Integer also compare by value.
            If comando.ExecuteScalar() = 0 Then
                ICValidaCheckSumDeTabelaPAF = True
            End If
            Return ICValidaCheckSumDeTabelaPAF
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Per-product counterpart of _validarCheckSumDeTabelaPAF: it returns True only when the scalar
    ''' from _selectValidarCheckSumDeRegistroPAFSQL equals 0.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef Produto As ProdutoBO) As Boolean Implements IProdutoDAL._validarCheckSumDeRegistroPAF
        '
        ' -- Obtém SQL Select
        ' --
        Dim SQLSelect As String = ProdutoDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        '
        ' -- Cria comando
        ' --
        Dim comando As New SqlClient.SqlCommand(SQLSelect, BDados.Conexao)
        ' Not set explicitly; a VB Boolean starts as False, so any result other than 0 returns
        ' False.
        Dim ICValidarCheckSumDeRegistroPAF As Boolean
        With Produto
            ' Here the keys use the underscored names @Cd_PessoaUsuaria and @Cd_Produto, each
            ' added only when nonzero, so the validation SQL must use those names and not
            ' @CdPessoaUsuaria.
            If .CdPessoaUsuaria Then
                comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            End If
            If .CdProduto Then
                comando.Parameters.Add("@Cd_Produto", SqlDbType.Int)
                comando.Parameters("@Cd_Produto").Value = .CdProduto
            End If
        End With

        ' --
        ' -- Executa comando
        ' --
        Try
            ' A result of 0 marks the record as valid; for example 1 returns False.
            If comando.ExecuteScalar() = 0 Then
                ICValidarCheckSumDeRegistroPAF = True
            End If
            Return ICValidarCheckSumDeRegistroPAF
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Product query with four required filters. Codes are sent only when nonzero and IcAtivo only
    ''' when it is not -1, matching the arguments given to _consultarProdutoSQLSelect.
    ''' </summary>
    Private Function _consultarProduto(ByRef BDados As BancoDeDados,
                                           ByVal CdPessoaUsuaria As Integer,
                                           ByVal CdProduto As Integer,
                                           ByVal CdGrupoProduto As Integer,
                                           ByVal IcAtivo As Integer) As Common.DbDataReader Implements IProdutoDAL._consultarProduto
        '
        ' -- Obtém SQL Select
        ' --
        Dim SQLSelect As String = ProdutoDALSQL._consultarProdutoSQLSelect(CdPessoaUsuaria, CdProduto, CdGrupoProduto, IcAtivo)
        '
        ' -- Cria comando
        ' --
        Dim comando As New SqlClient.SqlCommand(SQLSelect, BDados.Conexao)
        '
        ' -- Preeche parâmetro
        ' --
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdProduto <> 0 Then
            With comando
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If
        If CdGrupoProduto <> 0 Then
            With comando
                .Parameters.Add("@CdGrupoProduto", SqlDbType.Int)
                .Parameters("@CdGrupoProduto").Value = CdGrupoProduto
            End With
        End If
        ' -1 means no activity filter; any other value, 0 included, is sent as @IcAtivo.
        If IcAtivo <> -1 Then
            With comando
                .Parameters.Add("@IcAtivo", SqlDbType.Int)
                .Parameters("@IcAtivo").Value = IcAtivo
            End With
        End If
        ' --
        ' -- Executa comando
        ' --
        Try
            ' Returns an open reader that the caller must close.
            Return comando.ExecuteReader

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the update text from _calcularVendaMediaDeProdutosNoPeriodoSQL. That builder takes no
    ''' arguments, so only the parameter set varies with the inputs.
    ''' </summary>
    Private Sub _calcularVendaMediaDeProdutosNoPeriodo(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date, ByVal DtFinal As Date) Implements IProdutoDAL._calcularVendaMediaDeProdutosNoPeriodo
        Dim SQlUpdate As String = ProdutoDALSQL._calcularVendaMediaDeProdutosNoPeriodoSQL()
        '
        ' -- Cria comando
        ' --
        Dim comando As New SqlClient.SqlCommand(SQlUpdate, BDados.Conexao)
        '
        ' -- Preeche parâmetro
        ' --
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' DateTime.MinValue, the default of an unset Date, means the bound is not sent. A sent
        ' bound uses SqlDbType.Date, so its time part is dropped. Example: DtFinal at 18:30 on
        ' some day is sent as that day only.
        If DtInicial <> DateTime.MinValue Then
            With comando
                .Parameters.Add("@DtInicial", SqlDbType.Date)
                .Parameters("@DtInicial").Value = DtInicial
            End With
        End If
        If DtFinal <> DateTime.MinValue Then
            With comando
                .Parameters.Add("@DtFinal", SqlDbType.Date)
                .Parameters("@DtFinal").Value = DtFinal
            End With
        End If
        ' --
        ' -- Executa comando
        ' --
        Try
            ' The updated-row count is not read; only errors come back to the caller.
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Consultar os preço negociado do produto em uma abastecimento
    ''' </summary>
    ''' <param name="BDados">bando de dados</param>
    ''' <param name="CdPessoaUsuaria">pessoa usuaria</param>
    ''' <param name="CdProduto">produto</param>
    ''' <param name="CdTipoVenda">tipo de venda</param>
    ''' <param name="CdGrupoCliente">grupo de cliente</param>
    ''' <param name="CdCliente">cliente</param>
    ''' <param name="CdAbastecimento">abastecimento</param>
    ''' <returns>object</returns>
    Private Function _precoNegociadoProduto(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer, ByVal CdTipoVenda As Integer, ByVal CdGrupoCliente As Integer, ByVal CdCliente As Integer, ByVal CdAbastecimento As Integer, ByVal IcExigirIdentificacaoDoClienteNoAbastecimento As Boolean) As Common.DbDataReader Implements IProdutoDAL._precoNegociadoProduto
        '
        ' -- Obtém SQL Select
        ' --
        Dim SQLSelect As String = ProdutoDALSQL._precoNegociadoProdutoSQL(IcExigirIdentificacaoDoClienteNoAbastecimento)
        '
        ' -- Cria comando
        ' --
        Dim comando As New SqlClient.SqlCommand(SQLSelect, BDados.Conexao)
        '
        ' -- Preeche parâmetro
        ' --
        With comando
            ' All six values are always added, zero included, because the builder varies only with
            ' IcExigirIdentificacaoDoClienteNoAbastecimento, and the text can therefore reference
            ' any of them. Example: CdCliente = 0 is sent as 0, not left out.
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        With comando
            .Parameters.Add("@CdProduto", SqlDbType.Int)
            .Parameters("@CdProduto").Value = CdProduto
        End With
        With comando
            .Parameters.Add("@CdTipoVenda", SqlDbType.Int)
            .Parameters("@CdTipoVenda").Value = CdTipoVenda
        End With
        With comando
            .Parameters.Add("@CdGrupoCliente", SqlDbType.Int)
            .Parameters("@CdGrupoCliente").Value = CdGrupoCliente
        End With
        With comando
            .Parameters.Add("@CdCliente", SqlDbType.Int)
            .Parameters("@CdCliente").Value = CdCliente
        End With
        With comando
            .Parameters.Add("@CdAbastecimento", SqlDbType.Int)
            .Parameters("@CdAbastecimento").Value = CdAbastecimento
        End With

        ' --
        ' -- Executa comando
        ' --


        Try
            ' The caller receives the open reader and must close it before reusing the connection.
            Return comando.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the fixed text from _gestaoEstoqueSQL. Six parameters are always sent, and IcAtivo is
    ''' sent only when it is not -1.
    ''' </summary>
    Private Function _consultarGestaoEstoque(ByRef BDados As BancoDeDados,
                                        ByVal CdPessoaUsuaria As Integer,
                                        ByVal CdGrupoProduto As Integer,
                                        ByVal CdFornecedor As Integer,
                                        ByVal DtInicial As Date,
                                        ByVal DtFinal As Date,
                                        ByVal QtDiasSugestaoDeCompra As Integer,
                                        ByVal IcAtivo As Integer) As Common.DbDataReader Implements IProdutoDAL._consultarGestaoEstoque
        '
        ' -- Obtém SQL Select
        ' --
        Dim SQLSelect As String = ProdutoDALSQL._gestaoEstoqueSQL()
        '
        ' -- Cria comando
        ' --
        Dim comando As New SqlClient.SqlCommand(SQLSelect, BDados.Conexao)
        '
        ' -- Preeche parâmetro
        ' --
        With comando
            ' Values are sent as given, including zero codes and DateTime.MinValue dates, which
            ' are inside the range of SqlDbType.Date.
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        With comando
            .Parameters.Add("@CdGrupoProduto", SqlDbType.Int)
            .Parameters("@CdGrupoProduto").Value = CdGrupoProduto
        End With
        With comando
            .Parameters.Add("@CdFornecedor", SqlDbType.Int)
            .Parameters("@CdFornecedor").Value = CdFornecedor
        End With
        With comando
            .Parameters.Add("@DtInicial", SqlDbType.Date)
            .Parameters("@DtInicial").Value = DtInicial
        End With
        With comando
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With
        With comando
            .Parameters.Add("@QtDiasSugestaoDeCompra", SqlDbType.Int)
            .Parameters("@QtDiasSugestaoDeCompra").Value = QtDiasSugestaoDeCompra
        End With
        ' IcAtivo = -1 leaves @IcAtivo out; 0 is sent.
        If IcAtivo <> -1 Then
            With comando
                .Parameters.Add("@IcAtivo", SqlDbType.Int)
                .Parameters("@IcAtivo").Value = IcAtivo
            End With
        End If
        ' --
        ' -- Executa comando
        ' --
        Try
            ' Returns an open reader that the caller must close.
            Return comando.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Builds its text by calling _vereficarSeEPermitidoVendaDoItemSQL with all six arguments and
    ''' adds no parameter, so those values reach the query only through that text.
    ''' </summary>
    Private Function _vereficarSeEPermitidoVendaDoItem(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal CdProduto As Integer, ByVal IdEmpenho As String, ByVal CdVeiculo As String, ByVal CdCentroDeCustoCliente As Integer) As Common.DbDataReader Implements IProdutoDAL._vereficarSeEPermitidoVendaDoItem
        '
        ' -- Obtém SQL Select
        ' --
        Dim SQLSelect As String = ProdutoDALSQL._vereficarSeEPermitidoVendaDoItemSQL(CdPessoaUsuaria, CdCliente, CdProduto, IdEmpenho, CdVeiculo, CdCentroDeCustoCliente)
        '
        ' -- Cria comando
        ' --
        Dim comando As New SqlClient.SqlCommand(SQLSelect, BDados.Conexao)
        '
        ' -- Executa comando
        ' --
        Try
            ' Returns an open reader; the caller reads the result from it and must close it.
            Return comando.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Consultar preço de um determinado produto
    ''' </summary>
    ''' <param name="BDados">bando de dados</param>
    ''' <param name="CdProduto">identificador do produto</param>
    ''' <returns>preço do produto</returns>
    Private Function _obterPrecoDoProduto(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer) As Decimal Implements IProdutoDAL._obterPrecoDoProduto
        '
        ' -- Obtém SQL Select
        ' --
        Dim SQLSelect As String = ProdutoDALSQL._obterPrecoDoProdutoSQL()
        '
        ' -- Cria comando
        ' --
        Dim comando As New SqlClient.SqlCommand(SQLSelect, BDados.Conexao)
        '----------------------------------------
        With comando
            ' Both keys are always sent, zero included.
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        '------------------------------------------
        With comando
            .Parameters.Add("@CdProduto", SqlDbType.Int)
            .Parameters("@CdProduto").Value = CdProduto
        End With
        ' --
        ' -- Executa comando
        ' --
        Try
            ' The scalar is converted implicitly to Decimal; with no row, Nothing converts to 0,
            ' so an unknown product returns 0.
            Return comando.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Consultar preço de um determinado produto do bico
    ''' </summary>
    ''' <param name="BDados">bando de dados</param>
    ''' <param name="CdBico">identificador do bico</param>
    ''' <returns>preço do produto</returns>
    Private Function _obterPrecoDoProdutoDoBico(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdBico As Integer) As Decimal Implements IProdutoDAL._obterPrecoDoProdutoDoBico
        '
        ' -- Obtém SQL Select
        ' --
        Dim SQLSelect As String = ProdutoDALSQL._obterPrecoDoProdutoDoBicoSQL()
        '
        ' -- Cria comando
        ' --
        Dim comando As New SqlClient.SqlCommand(SQLSelect, BDados.Conexao)
        '
        With comando
            ' Both values are always sent, zero included.
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        '
        With comando
            .Parameters.Add("@CdBico", SqlDbType.Int)
            .Parameters("@CdBico").Value = CdBico
        End With
        ' --
        ' -- Executa comando
        ' --
        Try
            ' The conversion is the same as in _obterPrecoDoProduto: with no row, Nothing converts
            ' to 0, so an unknown CdBico returns 0.
            Return comando.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Obtém o comando para incluir o registro
    ''' </summary>
    ''' <param name="conexao">conexao com o banco de dados</param>
    ''' <returns>comando para incluir o registro</returns>
    ''' <remarks></remarks>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        '
        ' -- Obtém SQL Insert
        ' --
        Dim SQLIncluir As String = ProdutoDALSQL._consultarSQLInsert()
        ' Declares the full parameter set once, with type and size, and _incluir then assigns
        ' every value by name. The fourth argument of Add is the source column name, which a
        ' DataAdapter uses for mapping; this class sets the values directly.
        Dim comando As New SqlClient.SqlCommand(SQLIncluir, conexao)
        With comando
            ' For VarChar, the size limits what is sent, and a longer string is cut to it.
            ' Example: a 10-character CdCEST sends only its first 7. For Int, Bit, Float and Real
            ' the size has no effect, because those types have a fixed width.
            .Parameters.Add("@Cd_CEST", SqlDbType.VarChar, 7, "Cd_CEST")
            .Parameters.Add("@Cd_ContaMargemContribuicao", SqlDbType.Int, 10, "Cd_ContaMargemContribuicao")
            .Parameters.Add("@Cd_GrupoNBM", SqlDbType.Int, 10, "Cd_GrupoNBM")
            .Parameters.Add("@Cd_GrupoProduto", SqlDbType.Int, 10, "Cd_GrupoProduto")
            .Parameters.Add("@Cd_GrupoTributacaoPIS", SqlDbType.Int, 10, "Cd_GrupoTributacaoPIS")
            .Parameters.Add("@Cd_Natureza", SqlDbType.Int, 10, "Cd_Natureza")
            .Parameters.Add("@Cd_Origem", SqlDbType.VarChar, 1, "Cd_Origem")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
            .Parameters.Add("@Cd_ProdutoANP", SqlDbType.Int, 10, "Cd_ProdutoANP")
            .Parameters.Add("@Cd_ProdutoSEF", SqlDbType.Int, 10, "Cd_ProdutoSEF")
            .Parameters.Add("@Cd_Unidade", SqlDbType.VarChar, 2, "Cd_Unidade")
            .Parameters.Add("@Ds_CalculoValorTotal", SqlDbType.VarChar, 1, "Ds_CalculoValorTotal")
            .Parameters.Add("@Ds_ClassificacaoFiscal", SqlDbType.VarChar, 15, "Ds_ClassificacaoFiscal")
            .Parameters.Add("@Ds_SiglaProduto", SqlDbType.VarChar, 2, "Ds_SiglaProduto")
            .Parameters.Add("@Fl_Complemento", SqlDbType.Int, 10, "Fl_Complemento")
            .Parameters.Add("@Fl_VendBomba", SqlDbType.Bit, 6, "Fl_VendBomba")
            .Parameters.Add("@Ic_Ativo", SqlDbType.Bit, 6, "Ic_Ativo")
            .Parameters.Add("@Ic_PermitidoVenderFracaoDeUnidade", SqlDbType.Bit, 6, "Ic_PermitidoVenderFracaoDeUnidade")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_Produto", SqlDbType.VarChar, 120, "Nm_Produto")
            .Parameters.Add("@No_CalculoValorTotal", SqlDbType.Int, 10, "No_CalculoValorTotal")
            .Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
            .Parameters.Add("@No_PresIcms", SqlDbType.VarChar, 1, "No_PresIcms")
            .Parameters.Add("@No_SitTributaria", SqlDbType.VarChar, 3, "No_SitTributaria")
            .Parameters.Add("@No_Tipo", SqlDbType.Int, 10, "No_Tipo")
            .Parameters.Add("@No_TipoProducao", SqlDbType.Int, 10, "No_TipoProducao")
            .Parameters.Add("@No_TribIcms", SqlDbType.VarChar, 1, "No_TribIcms")
            .Parameters.Add("@Qt_DiferencaInventarioEstoque", SqlDbType.Float, 15, "Qt_DiferencaInventarioEstoque")
            .Parameters.Add("@Qt_Emitir", SqlDbType.Float, 15, "Qt_Emitir")
            .Parameters.Add("@Qt_Estoque", SqlDbType.Float, 15, "Qt_Estoque")
            ' Decimal parameters have size 15 but no Precision or Scale, so SqlClient takes both
            ' from each value as it is sent.
            .Parameters.Add("@Qt_EstoqueMinimo", SqlDbType.Decimal, 15, "Qt_EstoqueMinimo")
            .Parameters.Add("@Qt_SugestaoDeCompra", SqlDbType.Float, 15, "Qt_SugestaoDeCompra")
            .Parameters.Add("@Qt_Venda", SqlDbType.Decimal, 15, "Qt_Venda")
            .Parameters.Add("@Tx_BaseCalculo", SqlDbType.Float, 15, "Tx_BaseCalculo")
            .Parameters.Add("@Tx_Icms", SqlDbType.Real, 10, "Tx_Icms")
            .Parameters.Add("@Tx_IcmsStAnterior", SqlDbType.Decimal, 15, "Tx_IcmsStAnterior")
            .Parameters.Add("@Tx_IcmsSub", SqlDbType.Real, 10, "Tx_IcmsSub")
            .Parameters.Add("@Vl_BaseCalculoIcmsStAnterior", SqlDbType.Decimal, 15, "Vl_BaseCalculoIcmsStAnterior")
            .Parameters.Add("@Vl_CredIcmsMedio", SqlDbType.Decimal, 15, "Vl_CredIcmsMedio")
            .Parameters.Add("@Vl_CredIcmsMedioInicial", SqlDbType.Float, 15, "Vl_CredIcmsMedioInicial")
            .Parameters.Add("@Vl_CustoMedio", SqlDbType.Decimal, 15, "Vl_CustoMedio")
            .Parameters.Add("@Vl_PresIcms", SqlDbType.Decimal, 15, "Vl_PresIcms")
            .Parameters.Add("@Ic_SemGTIN", SqlDbType.Bit, 5, "Ic_SemGTIN")
            ' ImProduto is bound as an Image of up to 3000000 bytes.
            .Parameters.Add("@Im_Produto", SqlDbType.Image, 3000000, "Im_Produto")

            '*******************************************************************
            'campo Vl_UltimoCusto
            .Parameters.Add("@Vl_UltimoCusto", SqlDbType.Decimal, 15, "Vl_UltimoCusto")
            '*******************************************************************
            'campo Qt_EstoqueInicial
            .Parameters.Add("@Qt_EstoqueInicial", SqlDbType.Decimal, 15, "Qt_EstoqueInicial")
            '************************************************************************************
            'campo "Vl_CustoMedioInicial"
            .Parameters.Add("@Vl_CustoMedioInicial", SqlDbType.Decimal, 15, "Vl_CustoMedioInicial")

            ' Every name declared here has a matching assignment in _incluir. A new column
            ' therefore needs a declaration here, an assignment there, and a placeholder in
            ' ProdutoDALSQL._consultarSQLInsert.
            .Parameters.Add("@Cd_GrupoProdutoTef", SqlDbType.Int, 10, "Cd_GrupoProdutoTef")
            '******************************************************************************
        End With
        ' Returned without executing; _incluir fills the values and runs it.
        Return comando
    End Function
    ''' <summary>
    ''' Obtém o comando para Atualizar o registro
    ''' </summary>
    ''' <param name="conexao">conexao com o banco de dados</param>
    ''' <returns>comando para dados cadastrais</returns>
    ''' <remarks></remarks>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        '
        ' -- Obtém SQL Update
        ' --
        Dim SQLAtualizar As String = ProdutoDALSQL._consultarSQLUpdate()
        ' Declares the same parameters as _consultarComandoIncluir, for the update text. This
        ' list, the insert list and the assignments in _alterar must stay aligned.
        Dim comando As New SqlClient.SqlCommand(SQLAtualizar, conexao)
        With comando
            ' Sizes and types are the same as in the insert helper, so a value is cut or converted
            ' the same way by both commands.
            .Parameters.Add("@Cd_CEST", SqlDbType.VarChar, 7, "Cd_CEST")
            .Parameters.Add("@Cd_ContaMargemContribuicao", SqlDbType.Int, 10, "Cd_ContaMargemContribuicao")
            .Parameters.Add("@Cd_GrupoNBM", SqlDbType.Int, 10, "Cd_GrupoNBM")
            .Parameters.Add("@Cd_GrupoProduto", SqlDbType.Int, 10, "Cd_GrupoProduto")
            .Parameters.Add("@Cd_GrupoTributacaoPIS", SqlDbType.Int, 10, "Cd_GrupoTributacaoPIS")
            .Parameters.Add("@Cd_Natureza", SqlDbType.Int, 10, "Cd_Natureza")
            .Parameters.Add("@Cd_Origem", SqlDbType.VarChar, 1, "Cd_Origem")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
            .Parameters.Add("@Cd_ProdutoANP", SqlDbType.Int, 10, "Cd_ProdutoANP")
            .Parameters.Add("@Cd_ProdutoSEF", SqlDbType.Int, 10, "Cd_ProdutoSEF")
            .Parameters.Add("@Cd_Unidade", SqlDbType.VarChar, 2, "Cd_Unidade")
            .Parameters.Add("@Ds_CalculoValorTotal", SqlDbType.VarChar, 1, "Ds_CalculoValorTotal")
            .Parameters.Add("@Ds_ClassificacaoFiscal", SqlDbType.VarChar, 15, "Ds_ClassificacaoFiscal")
            .Parameters.Add("@Ds_SiglaProduto", SqlDbType.VarChar, 2, "Ds_SiglaProduto")
            .Parameters.Add("@Fl_Complemento", SqlDbType.Int, 10, "Fl_Complemento")
            .Parameters.Add("@Fl_VendBomba", SqlDbType.Bit, 6, "Fl_VendBomba")
            .Parameters.Add("@Ic_Ativo", SqlDbType.Bit, 6, "Ic_Ativo")
            .Parameters.Add("@Ic_PermitidoVenderFracaoDeUnidade", SqlDbType.Bit, 6, "Ic_PermitidoVenderFracaoDeUnidade")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_Produto", SqlDbType.VarChar, 120, "Nm_Produto")
            .Parameters.Add("@No_CalculoValorTotal", SqlDbType.Int, 10, "No_CalculoValorTotal")
            .Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
            .Parameters.Add("@No_PresIcms", SqlDbType.VarChar, 1, "No_PresIcms")
            .Parameters.Add("@No_SitTributaria", SqlDbType.VarChar, 3, "No_SitTributaria")
            .Parameters.Add("@No_Tipo", SqlDbType.Int, 10, "No_Tipo")
            .Parameters.Add("@No_TipoProducao", SqlDbType.Int, 10, "No_TipoProducao")
            .Parameters.Add("@No_TribIcms", SqlDbType.VarChar, 1, "No_TribIcms")
            .Parameters.Add("@Qt_DiferencaInventarioEstoque", SqlDbType.Float, 15, "Qt_DiferencaInventarioEstoque")
            .Parameters.Add("@Qt_Emitir", SqlDbType.Float, 15, "Qt_Emitir")
            .Parameters.Add("@Qt_Estoque", SqlDbType.Float, 15, "Qt_Estoque")
            .Parameters.Add("@Qt_EstoqueMinimo", SqlDbType.Decimal, 15, "Qt_EstoqueMinimo")
            .Parameters.Add("@Qt_SugestaoDeCompra", SqlDbType.Float, 15, "Qt_SugestaoDeCompra")
            .Parameters.Add("@Qt_Venda", SqlDbType.Decimal, 15, "Qt_Venda")
            .Parameters.Add("@Tx_BaseCalculo", SqlDbType.Float, 15, "Tx_BaseCalculo")
            .Parameters.Add("@Tx_Icms", SqlDbType.Real, 10, "Tx_Icms")
            .Parameters.Add("@Tx_IcmsStAnterior", SqlDbType.Decimal, 15, "Tx_IcmsStAnterior")
            .Parameters.Add("@Tx_IcmsSub", SqlDbType.Real, 10, "Tx_IcmsSub")
            .Parameters.Add("@Vl_BaseCalculoIcmsStAnterior", SqlDbType.Decimal, 15, "Vl_BaseCalculoIcmsStAnterior")
            .Parameters.Add("@Vl_CredIcmsMedio", SqlDbType.Decimal, 15, "Vl_CredIcmsMedio")
            .Parameters.Add("@Vl_CredIcmsMedioInicial", SqlDbType.Float, 15, "Vl_CredIcmsMedioInicial")
            .Parameters.Add("@Vl_CustoMedio", SqlDbType.Decimal, 15, "Vl_CustoMedio")
            .Parameters.Add("@Vl_PresIcms", SqlDbType.Decimal, 15, "Vl_PresIcms")
            .Parameters.Add("@Ic_SemGTIN", SqlDbType.Bit, 5, "Ic_SemGTIN")
            .Parameters.Add("@Im_Produto", SqlDbType.Image, 3000000, "Im_Produto")

            '*******************************************************************
            'campo Vl_UltimoCusto
            .Parameters.Add("@Vl_UltimoCusto", SqlDbType.Decimal, 15, "Vl_UltimoCusto")
            '*******************************************************************
            'campo Qt_EstoqueInicial
            .Parameters.Add("@Qt_EstoqueInicial", SqlDbType.Decimal, 15, "Qt_EstoqueInicial")
            '************************************************************************************
            'campo "Vl_CustoMedioInicial"
            .Parameters.Add("@Vl_CustoMedioInicial", SqlDbType.Decimal, 15, "Vl_CustoMedioInicial")

            ' Every name declared here is assigned in _alterar.
            .Parameters.Add("@Cd_GrupoProdutoTef", SqlDbType.Int, 10, "Cd_GrupoProdutoTef")
            '******************************************************************************
        End With
        ' Returned without executing; _alterar fills the values and runs it.
        Return comando
    End Function
    ''' <summary>
    ''' Obtém o comando para Excluir o registro
    ''' </summary>
    ''' <param name="conexao">conexao com o banco de dados</param>
    ''' <returns>comando para excluir o registro</returns>
    ''' <remarks></remarks>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Common.DbCommand
        '
        ' -- Obtém SQL Delete
        ' --
        Dim SQLExcluir As String = ProdutoDALSQL._consultarSQLDelete()
        ' Builds the delete command from _consultarSQLDelete, declaring only the two key
        ' parameters.
        Dim comando As New SqlClient.SqlCommand(SQLExcluir, conexao)
        With comando
            ' _excluir assigns both values by these exact names.
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        End With
        ' Returned without values; _excluir sets them and runs it.
        Return comando
    End Function

    ''' <summary>
    ''' Builds the command for _selectUpDateCheckSumDeRegistroPAFSQL, declaring the two keys that
    ''' _atualizarCheckSumDeRegistroPAF fills.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        '
        ' -- Obtém SQL Update
        ' --
        Dim SQLCheckSumDeRegistro As String = ProdutoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        ' The command is bound to the caller's connection, which must be open before it runs.
        Dim comando As New SqlClient.SqlCommand(SQLCheckSumDeRegistro, conexao)
        With comando
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        End With
        ' Returned without values; the caller assigns them, using DBNull for zero keys.
        Return comando
    End Function

    ''' <summary>
    ''' Builds the parameterless command for _selectUpDateCheckSumDeTabelaPAFSQL.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        '
        ' -- Obtém SQL Update
        ' --
        Dim SQLCheckSumDeTabelaPAF As String = ProdutoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        ' No parameters are declared, so the statement text must not reference any @ name.
        Dim comando As New SqlClient.SqlCommand(SQLCheckSumDeTabelaPAF, conexao)

        ' Returned to _atualizarCheckSumDeTabelaPAF, which executes it directly.
        Return comando
    End Function

#End Region
End Class
