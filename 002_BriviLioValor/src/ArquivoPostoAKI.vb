' Sends a point-of-sale's product data, sale validations, post-sale notices and cancellations to a
' remote loyalty service as JSON over HTTP POST, and records each outcome in the local discount
' and accrual tables. Every public method first loads the single loyalty program configuration for
' the current company and stops if there are zero or several rows, or if its URL is empty.
' Requests and responses are appended as JSON lines to text files under the common files folder,
' one file per product or note number. The discount records written by EnviarValidarCodigo are
' later read back by EnviarPosVenda and EnviarCancelamento, which take from them the key that
' identifies the sale to the service. On a fixed set of development and test computers, a fixed
' company code and the test endpoint replace the real ones.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports System.IO
Imports System.Text
Imports Newtonsoft.Json

Public Class ArquivoPostoAKI
    ''' <summary>
    ''' Data access object shared with every business-process helper built by the private factory
    ''' methods below; it stays Nothing when the module passed to the constructor is not one of the
    ''' listed cases.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User passed to every helper; the Friend constructor leaves it Nothing.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO
    Private _idConexaoCarregada As Integer

#Region "Construtores"

    ''' <summary>
    ''' Always throws, so an instance can only be built with a module and user or with an existing
    ''' BancoDeDados.
    ''' </summary>
    Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ArquivoBeBlue sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Each listed module gets its own BancoDeDados opened for that same module with an empty
    ''' second argument; any other module value leaves _BDados as Nothing.
    ''' </summary>
    Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)

        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Publico
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Publico, "")

            Case Comum.Enumerador.ModuloSistema.ERP
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ERP, "")

            Case Comum.Enumerador.ModuloSistema.Comercial
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Comercial, "")

            Case Comum.Enumerador.ModuloSistema.Transportadora
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Transportadora, "")

            Case Comum.Enumerador.ModuloSistema.PDV
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PDV, "")

            Case Comum.Enumerador.ModuloSistema.ComandaEletronica
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ComandaEletronica, "")

            Case Comum.Enumerador.ModuloSistema.OnLine
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.OnLine, "")
            Case Comum.Enumerador.ModuloSistema.AtualizarArquivo
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.AtualizarArquivo, "")
            Case Comum.Enumerador.ModuloSistema.OnLineLeitura
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.OnLineLeitura, "")
            Case Comum.Enumerador.ModuloSistema.Fidelidade
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Fidelidade, "")
        End Select
        Me._usuarioVO = UsuarioVO

    End Sub
    ''' <summary>
    ''' Reuses a caller's BancoDeDados; usuarioVO stays Nothing for instances built this way.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub
#End Region

#Region "Propriedades"
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
#End Region

#Region "Metodos Private"
    ''' <summary>
    ''' Each call builds a fresh helper bound to this instance's BDados and usuarioVO; the factories
    ''' below follow the same pattern, so no helper state carries over between calls.
    ''' </summary>
    Private Function _ProgramaFidelidadeAdministradoraBP() As ProgramaFidelidadeAdministradoraBP
        Return New ProgramaFidelidadeAdministradoraBP(Me.BDados, Me.usuarioVO)
    End Function
    Private Function _descontoFidelidadeAdministradoraBP() As DescontoFidelidadeAdministradoraBP
        Return New DescontoFidelidadeAdministradoraBP(Me.BDados, Me.usuarioVO)
    End Function
    Private Function _AcumuloFidelidadeAdministradoraBP() As AcumuloFidelidadeAdministradoraBP
        Return New AcumuloFidelidadeAdministradoraBP(Me.BDados, Me.usuarioVO)
    End Function
    Private Function _ItemNotaSaidaBP() As ItemNotaSaidaBP
        Return New ItemNotaSaidaBP(Me.BDados, Me.usuarioVO)
    End Function

    Private Function _ParametroProgramaFidelidadeAdministradoraBP() As ParametroProgramaFidelidadeAdministradoraBP
        Return New ParametroProgramaFidelidadeAdministradoraBP(Me.BDados, Me.usuarioVO)
    End Function
    Private Function _NotaSaidaBP() As NotaSaidaBP
        Return New NotaSaidaBP(Me.BDados, Me.usuarioVO)
    End Function
    Private Function _ProdutoBP() As ProdutoBP
        Return New ProdutoBP(Me.BDados, Me.usuarioVO)
    End Function
#End Region

#Region "Integração"

    ''' <summary>
    ''' Pushes one product to the service's product list endpoint so the service knows its current
    ''' price, status and codes, and returns the service's reply.
    ''' </summary>
    Public Function EnviarProduto(ProdutoBO As ProdutoBO) As RetornoIntegracaoProduto
        Dim sbSql As New StringBuilder
        Dim txtMensagemErro As String = String.Empty
        Dim ProgramaFidelidadeAdministradora As List(Of ProgramaFidelidadeAdministradoraBO)
        ' Filters the loyalty program configuration by the current company and the program name;
        ' the checks that follow require exactly one row.
        ProgramaFidelidadeAdministradora = _ProgramaFidelidadeAdministradoraBP._consultar(0, 0, Contexto.CdPessoaUsuaria, 0, 0, "", "PostoAki", 0)
        If ProgramaFidelidadeAdministradora.Count = 0 Then
            Throw New Exception("Venda com resgate PostoAki nao foi possivel encontrar os dados na tabela 'ProgramaFidelidadeAdministradora'")
        ElseIf ProgramaFidelidadeAdministradora.Count > 1 Then
            Throw New Exception("Venda com resgate  PostoAki existe mais de um registro na tabela 'ProgramaFidelidadeAdministradora' para o Posto Aki")
        End If


        ' An empty URL shows a message box and exits, so the function returns Nothing instead of
        ' throwing; callers must handle a Nothing reply.
        If ProgramaFidelidadeAdministradora(0).DsUrl = "" Then
            MsgBox("Entre em contato com o suporte, informe que Nao foi configurado URL em 'ProgramaFidelidadeAdministradora' para o Posto Aki")
            Exit Function
        End If

        ' The endpoint takes a list, so the single product is wrapped in a one-element list before
        ' sending.
        Dim CampoIntegracao As List(Of IntegracaoProduto) = New List(Of IntegracaoProduto)
        Dim IntegracaoProduto As New IntegracaoProduto
        With IntegracaoProduto
            .identificadorExternoProduto = ProdutoBO.CdProduto
            .descricaoProduto = ProdutoBO.NmProduto
            .modalidadeProduto = ProdutoBO.DsModalidadeProduto

            ' True when the computer name is one of the listed development or test machines; then
            ' a fixed company code is sent instead of the company's tax id with its punctuation
            ' removed.
            If Not (My.Computer.Name <> "NBDEV01" AndAlso My.Computer.Name <> "DESKTOP-DEV02" AndAlso My.Computer.Name <> "NBDEV03" AndAlso My.Computer.Name <> "DESKTOP-DEV04" AndAlso My.Computer.Name <> "SRVTESTE05") OrElse My.Computer.Name = "NBDEV06" Then
                .codigoEmpresa = "11222333000181"
            Else
                .codigoEmpresa = ValidarCampo.RetirarMarcadores(Contexto.EmpresaUsuariaBO.CdCgcCpf)
            End If


            .tokenIntegracao = Comum.PostoAki.DsTokenIntegracao
            .valor = ProdutoBO.VlPreco
            ' The boolean active flag is sent as the text "ATIVO" or "INATIVO".
            If ProdutoBO.IcAtivo = True Then
                .status = "ATIVO"
            Else
                .status = "INATIVO"
            End If
            .codigoBarras = ProdutoBO.CdCodBarras
            .ncm = ProdutoBO.DsClassificacaoFiscal
            .anp = ProdutoBO.CdProdutoANP.ToString
        End With
        CampoIntegracao.Add(IntegracaoProduto)
        ' The same machine test swaps the configured URL for the test endpoint; this changes only
        ' the in-memory object, not the stored configuration.
        If Not (My.Computer.Name <> "NBDEV01" AndAlso My.Computer.Name <> "DESKTOP-DEV02" AndAlso My.Computer.Name <> "NBDEV03" AndAlso My.Computer.Name <> "DESKTOP-DEV04" AndAlso My.Computer.Name <> "SRVTESTE05") OrElse My.Computer.Name = "NBDEV06" Then
            'URL de homologacao conforme descrito na pagina
            ProgramaFidelidadeAdministradora(0).DsUrl = "http://apihomolog.postoaki.com.br"
        End If

        Dim NmPDV As String = ObterNomeDoPDV()

        Dim RetornoIntegracaoProduto As RetornoIntegracaoProduto = Nothing
        Dim EnviarJson As New EnviarJson
        ' The request is logged before sending, so it is kept on disk even when the call fails;
        ' the file is named after the product code.
        SalvarArquivo("Sincronizador\PostoAki\EnvioIntegracaoProduto", IntegracaoProduto.identificadorExternoProduto.ToString(), IntegracaoProduto)

        ' The request and response share the error folder and client id used by the other calls.
        RetornoIntegracaoProduto = EnviarJson.Enviar(Of RetornoIntegracaoProduto)(CampoIntegracao, "POST", "", ProgramaFidelidadeAdministradora(0).DsUrl + "/api/v1/integracao/produto/lista", Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS + "\PDV\PostoAkiValidarCodigoErro", Contexto.IdClienteBD, "PostoAki", False)

        SalvarArquivo("Sincronizador\PostoAki\RetornoIntegracaoProduto", IntegracaoProduto.identificadorExternoProduto.ToString(), RetornoIntegracaoProduto)

        Return RetornoIntegracaoProduto

    End Function

    ''' <summary>
    ''' Reads back a validation already stored for this note and returns the sum of its discounts,
    ''' without calling the service.
    ''' </summary>
    Public Function VerificarSeExisteValidarCodigoParaNotaEmAndamento(ByVal NoNota As Integer, ByVal DsTipoCodigo As String) As Decimal

        Dim ProgramaFidelidadeAdministradora As List(Of ProgramaFidelidadeAdministradoraBO)
        ProgramaFidelidadeAdministradora = _ProgramaFidelidadeAdministradoraBP().Consultar(0, 0, Contexto.CdPessoaUsuaria, 0, 0, "", "PostoAki", 0)
        If ProgramaFidelidadeAdministradora.Count = 0 Then
            Throw New Exception("Venda com resgate PostoAki nao foi possivel encontrar os dados na tabela 'ProgramaFidelidadeAdministradora'")
        ElseIf ProgramaFidelidadeAdministradora.Count > 1 Then
            Throw New Exception("Venda com resgate  PostoAki existe mais de um registro na tabela 'ProgramaFidelidadeAdministradora' para o Posto Aki")
        End If

        If ProgramaFidelidadeAdministradora(0).DsUrl = "" Then
            MsgBox("Entre em contato com o suporte, informe que Nao foi configurado URL em 'ProgramaFidelidadeAdministradora' para o Posto Aki")
            Return Nothing
        End If
        Dim RetornoValidarCodigo As New List(Of RetornoValidarCodigo)
        Dim DsJsonRetornoValidarCodigo As String = String.Empty
        ' Returns the response JSON stored for this note, or an empty string when none is stored.
        DsJsonRetornoValidarCodigo = _descontoFidelidadeAdministradoraBP().VerificarSeExisteValidarCodigoParaNotaOuAbastecimentoEmAndamento(Contexto.CdPessoaUsuaria, 104, NoNota, 0)
        Dim VlDescontoTotal As Decimal = 0
        ' With no stored JSON the total stays 0. Example: two stored entries with
        ' valorDescontoTotal 1.50 and 2.25 return 3.75.
        If DsJsonRetornoValidarCodigo <> String.Empty Then
            RetornoValidarCodigo = JsonConvert.DeserializeObject(Of List(Of RetornoValidarCodigo))(DsJsonRetornoValidarCodigo)
            For Each RetornoValidarCodigo1 In RetornoValidarCodigo
                VlDescontoTotal = VlDescontoTotal + RetornoValidarCodigo1.valorDescontoTotal
                DsTipoCodigo = RetornoValidarCodigo1.tipoCodigo
            Next
        End If
        Return VlDescontoTotal

    End Function

    ''' <summary>
    ''' Validates the customer's code for every item of the note, stores the discount and/or accrual
    ''' the service grants, and returns the summed discount. DsTipoCodigo is ByRef, so after a
    ''' successful call it holds the type reported in the last response entry.
    ''' </summary>
    Public Function EnviarValidarCodigo(ByVal NoNota As Integer, ByVal VlTotal As Decimal, ByVal DsCPF As String, ByVal DtVenda As Date, _
                                        ByVal CodigoValidacao As String, ByRef DsTipoCodigo As String) As Decimal

        Dim sbSql As New StringBuilder
        Dim VlDesconto As Decimal = 0
        Dim CdProduto As Integer = 0
        Dim ProgramaFidelidadeAdministradora As List(Of ProgramaFidelidadeAdministradoraBO)
        ProgramaFidelidadeAdministradora = _ProgramaFidelidadeAdministradoraBP().Consultar(0, 0, Contexto.CdPessoaUsuaria, 0, 0, "", "PostoAki", 0)
        If ProgramaFidelidadeAdministradora.Count = 0 Then
            Throw New Exception("Venda com resgate PostoAki nao foi possivel encontrar os dados na tabela 'ProgramaFidelidadeAdministradora'")
        ElseIf ProgramaFidelidadeAdministradora.Count > 1 Then
            Throw New Exception("Venda com resgate  PostoAki existe mais de um registro na tabela 'ProgramaFidelidadeAdministradora' para o Posto Aki")
        End If
        If ProgramaFidelidadeAdministradora(0).DsUrl = "" Then
            MsgBox("Entre em contato com o suporte, informe que Nao foi configurado URL em 'ProgramaFidelidadeAdministradora' para o Posto Aki")
            ' Returning Nothing from a Decimal function yields 0, so a missing URL looks like a
            ' validation with no discount.
            Return Nothing
        End If
        Dim ItemNotaSaidaBO As List(Of ItemNotaSaidaBO)
        ' Loads the note's items; each one becomes a separate validation entry in the request.
        ItemNotaSaidaBO = _ItemNotaSaidaBP().Consultar(Contexto.CdPessoaUsuaria, 104, 0, NoNota, 0, 0)

        Dim ValidarCodigo As List(Of ValidarCodigo) = New List(Of ValidarCodigo)
        Dim ValidarCodigos As ValidarCodigo
        Dim VlPreco As Decimal = 0

        For Each ItemNotaSaidaBO1 In ItemNotaSaidaBO
            ValidarCodigos = New ValidarCodigo
            With ValidarCodigos

                ' After the loop CdProduto holds the product of the last item. The Catch below
                ' looks up and resends the product of every item.
                CdProduto = ItemNotaSaidaBO1.CdProduto
                .codigoColaborador = Contexto.CdUsuario
                .nomeColaborador = Contexto.NmFuncionario
                .codigoValidacao = CodigoValidacao
                VlPreco = _ProdutoBP().ObterPrecoDoProduto(ItemNotaSaidaBO1.CdPessoaUsuaria, ItemNotaSaidaBO1.CdProduto)
                ' Uses the product's current registered price, not the price stored on the item,
                ' so the service can compare it with its own. Example: price 5.899 and quantity
                ' 10.123 give 59.715577, sent as 59.72.
                .valorVenda = Math.Round((VlPreco * ItemNotaSaidaBO1.QtUnidade), 2)
                ' Quantity is rounded to three decimals, so 10.12345 is sent as 10.123.
                .quantidade = Math.Round(ItemNotaSaidaBO1.QtUnidade, 3)
                If Not (My.Computer.Name <> "NBDEV01" AndAlso My.Computer.Name <> "DESKTOP-DEV02" AndAlso My.Computer.Name <> "NBDEV03" AndAlso My.Computer.Name <> "DESKTOP-DEV04" AndAlso My.Computer.Name <> "SRVTESTE05") OrElse My.Computer.Name = "NBDEV06" Then
                    .codigoEmpresa = "11222333000181"
                Else
                    .codigoEmpresa = ValidarCampo.RetirarMarcadores(Contexto.EmpresaUsuariaBO.CdCgcCpf)
                End If
                .tokenIntegracao = Comum.PostoAki.DsTokenIntegracao
                .identificadorExternoProduto = ItemNotaSaidaBO1.CdProduto
                ' Date and time are sent as separate text fields in day/month/year and 24-hour
                ' formats, for example "05/03/2024" and "14:07:09".
                .dataVenda = Format(DtVenda, "dd/MM/yyyy")
                .horaVenda = Format(DtVenda, "HH:mm:ss")
                .contigencia = False
            End With
            ValidarCodigo.Add(ValidarCodigos)
        Next

        If Not (My.Computer.Name <> "NBDEV01" AndAlso My.Computer.Name <> "DESKTOP-DEV02" AndAlso My.Computer.Name <> "NBDEV03" AndAlso My.Computer.Name <> "DESKTOP-DEV04" AndAlso My.Computer.Name <> "SRVTESTE05") OrElse My.Computer.Name = "NBDEV06" Then
            'URL de homologacao conforme descrito na pagina
            ProgramaFidelidadeAdministradora(0).DsUrl = "http://apihomolog.postoaki.com.br"
        End If
        Dim RetornoValidarCodigo As New List(Of RetornoValidarCodigo)
        Dim NmPDV As String = ObterNomeDoPDV()

        Dim EnviarJson As New Comum.EnviarJson
        Dim VlcodigoErro As Integer = 0
        ' Appends the request to the note's file before sending, so a failed call still leaves the
        ' request on disk.
        SalvarArquivo("PDV\PostoAki\EnvioValidarCodigo", NoNota.ToString(), ValidarCodigo)

        Try
            ' Any service error surfaces as an exception handled by the Catch below.
            RetornoValidarCodigo = EnviarJson.Enviar(Of RetornoValidarCodigo)(ValidarCodigo, "POST", "", ProgramaFidelidadeAdministradora(0).DsUrl + "/api/v1/integracao/validarcodigo/lista", Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS + "\PDV\PostoAkiValidarCodigoErro", Contexto.IdClienteBD, "PostoAki", True)

            SalvarArquivo("PDV\PostoAki\RetornoValidarCodigo", NoNota.ToString(), RetornoValidarCodigo)

            ' Discounts from all response entries are summed, while the type keeps only the value
            ' of the last entry; the records below use the first entry's authentication key.
            For Each RetornoValidarCodigo1 In RetornoValidarCodigo
                VlDesconto = VlDesconto + RetornoValidarCodigo1.valorDescontoTotal
                DsTipoCodigo = RetornoValidarCodigo1.tipoCodigo
            Next


            ' "DESCONTO" writes a finished discount record, "PONTUACAO" writes a finished accrual
            ' record, and "DESCONTO_PONTUACAO" writes both with the same key and response JSON.
            If DsTipoCodigo = "DESCONTO" Then
                Me._descontoFidelidadeAdministradoraBP().SalvarDescontoNotaSaidaPostoAki(Contexto.CdPessoaUsuaria, ProgramaFidelidadeAdministradora(0).CdProgramaFidelidadeAdministradora, _
                                                                                         DsCPF, 104, NoNota, VlTotal, VlDesconto, RetornoValidarCodigo(0).chaveAutenticacao, String.Empty, JsonConvert.SerializeObject(RetornoValidarCodigo), String.Empty, _
                                                                                         Comum.Enumerador.AndamentoDescontoFidelidadeAdministadora.Finalizado)
            ElseIf DsTipoCodigo = "PONTUACAO" Then
                Me._AcumuloFidelidadeAdministradoraBP().SalvarAcumoloPostoAkiNotaSaida(Contexto.CdPessoaUsuaria, DsCPF, 104, NoNota, VlTotal, RetornoValidarCodigo(0).chaveAutenticacao, JsonConvert.SerializeObject(RetornoValidarCodigo), Comum.Enumerador.AndamentoAcumuloFidelidadeAdministadora.Finalizado)
            ElseIf DsTipoCodigo = "DESCONTO_PONTUACAO" Then
                Me._descontoFidelidadeAdministradoraBP().SalvarDescontoNotaSaidaPostoAki(Contexto.CdPessoaUsuaria, ProgramaFidelidadeAdministradora(0).CdProgramaFidelidadeAdministradora, DsCPF, 104, NoNota, _
                                                                                        VlTotal, VlDesconto, RetornoValidarCodigo(0).chaveAutenticacao, String.Empty, JsonConvert.SerializeObject(RetornoValidarCodigo), String.Empty, Comum.Enumerador.AndamentoDescontoFidelidadeAdministadora.Finalizado)
                Me._AcumuloFidelidadeAdministradoraBP().SalvarAcumoloPostoAkiNotaSaida(Contexto.CdPessoaUsuaria, DsCPF, 104, NoNota, VlTotal, RetornoValidarCodigo(0).chaveAutenticacao, JsonConvert.SerializeObject(RetornoValidarCodigo), Comum.Enumerador.AndamentoAcumuloFidelidadeAdministadora.Finalizado)
            Else
                ' An unknown type also passes through the Catch below; its message does not
                ' contain the price-mismatch text, so it is rethrown unchanged.
                Throw New Exception("O sistema não foi implementando para ter o tipo : " + DsTipoCodigo)
            End If

        Catch Ex As Exception
            ' The price-mismatch case is recognized only by searching the exception message for
            ' that fixed text, so any change to the service's wording sends it to the plain
            ' rethrow.
            If Ex.Message.IndexOf("O valor do produto enviado está diferente do valor cadastrado no sistema") <> -1 Then
                For Each ItemNotaSaidaBO1 In ItemNotaSaidaBO
                    Dim ProdutoBO As ProdutoBO = _ProdutoBP.Obter(Contexto.CdPessoaUsuaria, ItemNotaSaidaBO1.CdProduto)
                    If Not ProdutoBO Is Nothing Then
                        ' Each item's product is resent so the service holds the current price. The sale still
                        ' fails with "Tente novamente", so the operator has to validate the code again
                        ' against the updated price.
                        EnviarProduto(ProdutoBO)
                    End If
                Next
                ' The new message starts with "Tente novamente" and keeps the original text.
                Throw New Exception(String.Format("Tente novamente : {0}", Ex.Message))
            Else
                ' Every other failure reaches the caller after the request file was written but
                ' before any local record was saved.
                Throw Ex
            End If
        End Try


        Return VlDesconto

    End Function

    ''' <summary>
    ''' Notifies the service after a sale using the key saved at validation, then marks the local
    ''' records as cancelled with zero amounts.
    ''' </summary>
    Public Function EnviarPosVenda(ByVal NoNota As Integer, ByVal DsTipoCodigo As String) As List(Of RetornoPosVenda)

        Dim sbSql As New StringBuilder
        Dim ProgramaFidelidadeAdministradora As List(Of ProgramaFidelidadeAdministradoraBO)
        ProgramaFidelidadeAdministradora = _ProgramaFidelidadeAdministradoraBP().Consultar(0, 0, Contexto.CdPessoaUsuaria, 0, 0, "", "PostoAki", 0)
        If ProgramaFidelidadeAdministradora.Count = 0 Then
            Throw New Exception("Venda com resgate PostoAki nao foi possivel encontrar os dados na tabela 'ProgramaFidelidadeAdministradora'")
        ElseIf ProgramaFidelidadeAdministradora.Count > 1 Then
            Throw New Exception("Venda com resgate  PostoAki existe mais de um registro na tabela 'ProgramaFidelidadeAdministradora' para o Posto Aki")
        End If

        If ProgramaFidelidadeAdministradora(0).DsUrl = "" Then
            MsgBox("Entre em contato com o suporte, informe que Nao foi configurado URL em 'ProgramaFidelidadeAdministradora' para o Posto Aki")
            Return Nothing
        End If

        Dim DescontoFidelidadeAdministradoraBO As New DescontoFidelidadeAdministradoraBO(Me.BDados)
        Dim AcumuloFidelidadeAdministradoraBO As New AcumuloFidelidadeAdministradoraBO(Me.BDados)
        Dim DsChaveAutenticacao As String = String.Empty
        ' Only "PONTUACAO" reads the accrual record; every other type, including
        ' "DESCONTO_PONTUACAO", reads the discount record. In each case the first row found for
        ' the note is used, and its DsIdentificacaoVenda becomes the key sent.
        If DsTipoCodigo = "PONTUACAO" Then
            AcumuloFidelidadeAdministradoraBO = Me._AcumuloFidelidadeAdministradoraBP().Consultar(Contexto.CdPessoaUsuaria, 0, 0, "", 104, NoNota, 0, "", Nothing, Nothing)(0)
            DsChaveAutenticacao = AcumuloFidelidadeAdministradoraBO.DsIdentificacaoVenda
        Else
            DescontoFidelidadeAdministradoraBO = Me._descontoFidelidadeAdministradoraBP().Consultar(0, Contexto.CdPessoaUsuaria, 0, "", "", Nothing, 0, 104, NoNota, 0, Nothing, Nothing)(0)
            DsChaveAutenticacao = DescontoFidelidadeAdministradoraBO.DsIdentificacaoVenda
        End If

        Dim PosVenda As New PosVenda
        With PosVenda
            .tokenIntegracao = Comum.PostoAki.DsTokenIntegracao
            .chaveAutenticacao = DsChaveAutenticacao
        End With

        If Not (My.Computer.Name <> "NBDEV01" AndAlso My.Computer.Name <> "DESKTOP-DEV02" AndAlso My.Computer.Name <> "NBDEV03" AndAlso My.Computer.Name <> "DESKTOP-DEV04" AndAlso My.Computer.Name <> "SRVTESTE05") OrElse My.Computer.Name = "NBDEV06" Then
            'URL de homologacao conforme descrito na pagina
            ProgramaFidelidadeAdministradora(0).DsUrl = "http://apihomolog.postoaki.com.br"
        End If
        Dim RetornoPosVenda As New List(Of RetornoPosVenda)
        Dim NmPDV As String = ObterNomeDoPDV()

        Dim EnviarJson As New Comum.EnviarJson
        Dim VlcodigoErro As Integer = 0

        SalvarArquivo("PDV\PostoAki\EnvioPosVenda", NoNota.ToString(), PosVenda)
        ' Sent through the same error folder and client id as the validation call.
        RetornoPosVenda = EnviarJson.Enviar(Of RetornoPosVenda)(PosVenda, "POST", "", ProgramaFidelidadeAdministradora(0).DsUrl + "/api/v1/integracao/posvenda", Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS + "\PDV\PostoAkiValidarCodigoErro", Contexto.IdClienteBD, "PostoAki", True)
        ' The response is appended to the note's file in the validation response folder, so that
        ' file holds both the validation and post-sale replies in order.
        SalvarArquivo("PDV\PostoAki\RetornoValidarCodigo", NoNota.ToString(), RetornoPosVenda)


        ' Here the key from the post-sale response goes into the position after the one filled at
        ' validation, CPF and amounts are blank or zero, and the status becomes Cancelado.
        If DsTipoCodigo = "DESCONTO" Then
            Me._descontoFidelidadeAdministradoraBP().SalvarDescontoNotaSaidaPostoAki(Contexto.CdPessoaUsuaria, ProgramaFidelidadeAdministradora(0).CdProgramaFidelidadeAdministradora, _
                                                                                     String.Empty, 104, NoNota, 0, 0, String.Empty, RetornoPosVenda(0).chaveAutenticacao, String.Empty, JsonConvert.SerializeObject(RetornoPosVenda), Enumerador.AndamentoDescontoFidelidadeAdministadora.Cancelado)
        ElseIf DsTipoCodigo = "PONTUACAO" Then
            Me._AcumuloFidelidadeAdministradoraBP().SalvarAcumoloPostoAkiNotaSaida(Contexto.CdPessoaUsuaria, String.Empty, 104, NoNota, 0, RetornoPosVenda(0).chaveAutenticacao, JsonConvert.SerializeObject(RetornoPosVenda), Enumerador.AndamentoAcumuloFidelidadeAdministadora.Cancelado)
        ElseIf DsTipoCodigo = "DESCONTO_PONTUACAO" Then
            Me._descontoFidelidadeAdministradoraBP().SalvarDescontoNotaSaidaPostoAki(Contexto.CdPessoaUsuaria, ProgramaFidelidadeAdministradora(0).CdProgramaFidelidadeAdministradora, String.Empty, 104, NoNota, 0, 0, String.Empty, RetornoPosVenda(0).chaveAutenticacao, String.Empty, JsonConvert.SerializeObject(RetornoPosVenda), Enumerador.AndamentoDescontoFidelidadeAdministadora.Cancelado)
            Me._AcumuloFidelidadeAdministradoraBP().SalvarAcumoloPostoAkiNotaSaida(Contexto.CdPessoaUsuaria, String.Empty, 104, NoNota, 0, RetornoPosVenda(0).chaveAutenticacao, JsonConvert.SerializeObject(RetornoPosVenda), Enumerador.AndamentoAcumuloFidelidadeAdministadora.Cancelado)
        Else
            ' An unknown type throws only after the service call has already been made and logged.
            Throw New Exception("O sistema não foi implementando para ter o tipo : " + DsTipoCodigo)
        End If

        Return RetornoPosVenda

    End Function

    ''' <summary>
    ''' Cancels one stored discount on the service side, then marks it Cancelado locally; a missing
    ''' URL returns False because Nothing converts to False.
    ''' </summary>
    Public Function EnviarCancelamento(ByVal CdDescontoFidelidadeAdministradora As Integer) As Boolean
        Dim sbSql As New StringBuilder
        Dim ProgramaFidelidadeAdministradora As List(Of ProgramaFidelidadeAdministradoraBO)
        ProgramaFidelidadeAdministradora = Me._ProgramaFidelidadeAdministradoraBP().Consultar(0, 0, Contexto.CdPessoaUsuaria, 0, 0, "", "PostoAki", 0)
        If ProgramaFidelidadeAdministradora.Count = 0 Then
            Throw New Exception("Venda com resgate PostoAki nao foi possivel encontrar os dados na tabela 'ProgramaFidelidadeAdministradora'")
        ElseIf ProgramaFidelidadeAdministradora.Count > 1 Then
            Throw New Exception("Venda com resgate  PostoAki existe mais de um registro na tabela 'ProgramaFidelidadeAdministradora' para o Posto Aki")
        End If

        If ProgramaFidelidadeAdministradora(0).DsUrl = "" Then
            MsgBox("Entre em contato com o suporte, informe que Nao foi configurado URL em 'ProgramaFidelidadeAdministradora' para o Posto Aki")
            Return Nothing
        End If
        Dim DescontoFidelidadeAdministradoraBO As New DescontoFidelidadeAdministradoraBO(Me.BDados)

        ' Looks up the discount by its own id and takes the first row; its DsIdentificacaoVenda is
        ' the key the service identifies the sale by.
        DescontoFidelidadeAdministradoraBO = Me._descontoFidelidadeAdministradoraBP().Consultar(CdDescontoFidelidadeAdministradora, Contexto.CdPessoaUsuaria, 0, "", "", Nothing, 0, 0, 0, 0, Nothing, Nothing)(0)

        Dim CancelarVenda As New CancelarVenda
        With CancelarVenda
            .tokenIntegracao = Comum.PostoAki.DsTokenIntegracao
            .chaveAutenticacao = DescontoFidelidadeAdministradoraBO.DsIdentificacaoVenda
        End With

        If Not (My.Computer.Name <> "NBDEV01" AndAlso My.Computer.Name <> "DESKTOP-DEV02" AndAlso My.Computer.Name <> "NBDEV03" AndAlso My.Computer.Name <> "DESKTOP-DEV04" AndAlso My.Computer.Name <> "SRVTESTE05") OrElse My.Computer.Name = "NBDEV06" Then
            'URL de homologacao conforme descrito na pagina
            ProgramaFidelidadeAdministradora(0).DsUrl = "http://apihomolog.postoaki.com.br"
        End If

        Dim RetornoValidarCodigo As New List(Of RetornoValidarCodigo)
        Dim NmPDV As String = ObterNomeDoPDV()

        Dim EnviarJson As New Comum.EnviarJson
        Dim VlcodigoErro As Integer = 0

        ' The request and response files are named after the discount record's id rather than a
        ' note number.
        SalvarArquivo("PDV\PostoAki\EnvioCancelarVenda", DescontoFidelidadeAdministradoraBO.CdDescontoFidelidadeAdministradora.ToString, CancelarVenda)

        RetornoValidarCodigo = EnviarJson.Enviar(Of RetornoValidarCodigo)(CancelarVenda, "POST", "", ProgramaFidelidadeAdministradora(0).DsUrl + "/api/v1/integracao/cancelarvenda", Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS + "\PDV\PostoAkiValidarCodigoErro", Contexto.IdClienteBD, "PostoAki", True)

        SalvarArquivo("PDV\PostoAki\RetornoCancelarVenda", DescontoFidelidadeAdministradoraBO.CdDescontoFidelidadeAdministradora.ToString, RetornoValidarCodigo)

        ' The local status becomes Cancelado only after Enviar returns. If the call
        ' throws, the record stays as it was.
        Me._descontoFidelidadeAdministradoraBP.SalvarCancelamentoPostoAki(Contexto.CdPessoaUsuaria, DescontoFidelidadeAdministradoraBO.CdDescontoFidelidadeAdministradora, Enumerador.AndamentoDescontoFidelidadeAdministadora.Cancelado)

        Return True

    End Function
    ''' <summary>
    ''' Enforces per-CPF daily and monthly limits on discounted notes, throwing when a limit is
    ''' already reached and returning True otherwise.
    ''' </summary>
    Private Function _verificarRegraParaDesconto(ByVal NoNota As Integer, ByVal CPF As String, ByVal DtEmissao As Date) As Boolean
        Dim ProgramaFidelidadeAdministradora As List(Of ProgramaFidelidadeAdministradoraBO)
        ProgramaFidelidadeAdministradora = Me._ProgramaFidelidadeAdministradoraBP().Consultar(0, 0, Contexto.CdPessoaUsuaria, 0, 0, "", "POSTOAKI", 0)
        ' The CPF is stripped of punctuation before counting; True asks for the count on the
        ' emission day and False for the count in its month.
        Dim QtNotasNoDiaCliente As Integer = _descontoFidelidadeAdministradoraBP().ObterDescontoPorMesOuDiaPorCPF(ValidarCampo.RetirarMarcadores(CPF), DtEmissao, True)
        ' The test is >=, so the current note is refused when the count already equals the limit.
        ' Example: a daily limit of 2 with 2 notes already that day throws.
        If QtNotasNoDiaCliente >= ProgramaFidelidadeAdministradora(0).QtAcumuloPermitidoPorDia Then
            Throw New Exception("Não e permitido desconto por CPF mais que : " + ProgramaFidelidadeAdministradora(0).QtAcumuloPermitidoPorDia.ToString + " notas por dia")
        End If

        Dim QtNotaNoMeClientes As Integer = _descontoFidelidadeAdministradoraBP().ObterDescontoPorMesOuDiaPorCPF(ValidarCampo.RetirarMarcadores(CPF), DtEmissao, False)
        If QtNotaNoMeClientes >= ProgramaFidelidadeAdministradora(0).QtAcumuloPermitidoPorMes Then
            Throw New Exception("Não e permitido desconto por CPF mais que : " + ProgramaFidelidadeAdministradora(0).QtAcumuloPermitidoPorMes.ToString + " notas por mês")
        End If

        Return True

    End Function

    ''' <summary>
    ''' Appends one JSON line per call to &lt;common
    ''' folder&gt;\&lt;NmPasta&gt;\&lt;NmArquivo&gt;.txt, creating the folder when needed.
    ''' </summary>
    Private Sub SalvarArquivo(ByVal NmPasta As String, ByVal NmArquivo As String, ByVal PostoAki As Object)
        Dim sbSql As New StringBuilder
        Dim caminhoFinal As String = Constante.CAMIMHO_ARQUIVOS_COMUNS + "\" + NmPasta

        Try

            If Not My.Computer.FileSystem.DirectoryExists(caminhoFinal) Then
                My.Computer.FileSystem.CreateDirectory(caminhoFinal)
            End If

            Dim txtJson As String = String.Empty
            ' A Nothing object is written as an empty line, so the file still records that the
            ' call took place.
            If Not PostoAki Is Nothing Then
                txtJson = JsonConvert.SerializeObject(PostoAki)
            End If
            ' The True argument opens the file for appending, so repeated calls for the same note
            ' or product add lines instead of overwriting.
            Dim oStreamWriter As StreamWriter = New StreamWriter(caminhoFinal + "\" + NmArquivo + ".txt", True)

            oStreamWriter.WriteLine(txtJson)
            oStreamWriter.Flush()
            oStreamWriter.Dispose()

        Catch Ex As Exception
            ' Write errors are only logged, so a disk problem never interrupts the integration
            ' call that requested the log.
            BriviLio.Valor.Comum.Log.LogErros.Escrever(My.Application.Log, Ex, System.Diagnostics.TraceEventType.Error, Contexto.IdClienteBD)
        End Try

    End Sub

    ''' <summary>
    ''' Builds an identifier made of the uppercase computer name, a hyphen and the C: drive's serial
    ''' number, for example "CAIXA1-123456789".
    ''' </summary>
    Private Function ObterNomeDoPDV() As String
        Return My.Computer.Name.ToUpper + "-" + ObterNumeroDoSerieHd("C")
    End Function
    ''' <summary>
    ''' Reads the volume serial number through the late-bound COM object Scripting.FileSystemObject;
    ''' the number is converted to the function's String return type.
    ''' </summary>
    Private Function ObterNumeroDoSerieHd(ByVal Drive As String) As String
        Dim fso As Object = Nothing
        Dim dr As Object = Nothing
        fso = CreateObject("Scripting.FileSystemObject")


        ' A non-empty drive letter selects that drive directly; ObterNomeDoPDV always passes "C".
        If Drive <> "" Then
            dr = fso.GetDrive(Drive)
        Else
            dr = fso.GetDrive(fso.GetDriveName)
        End If

        If dr.IsReady Then
            ' The serial can come back negative, so its absolute value is taken to keep the
            ' identifier free of a minus sign.
            Return Math.Abs(dr.SerialNumber) ' Calcula o número de série.

        Else

            ' A drive that is not ready yields "-1" after conversion to String, so the identifier
            ' ends in "--1".
            Return -1 'drive não está pronto...

        End If

    End Function
#End Region
End Class
