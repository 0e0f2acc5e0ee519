' Public operations for customer records: saving, including and deleting customers, customer
' lookups, credit checks, whether a product may be sold to a customer, and per-product sale
' restrictions. Nearly every public method follows the same pattern: it opens the shared BDados
' connection, checks the permission where one is needed, delegates to a private underscore method
' or to a ClienteBO, and closes the connection in Finally. Batch saves and deletes check the
' permission on one connection, close it, then reopen it inside a new TransactionScope so that the
' whole batch commits or rolls back as one unit. Sale checks report a refusal by throwing, and the
' message explains the quantities involved.
Imports System.Transactions
Imports BriviLio.Valor.Comum
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json
Imports BriviLio.Valor.DFe
Imports BriviLio.Valor.Controlador


Partial Public Class ClienteBP
#Region "CRUD"
   ''' <summary>
   ''' Only items whose FoiAtualizado is set are written. Every item gets the same BDados before its
   ''' _salvar runs.
   ''' </summary>
   Public Sub Salvar(ByRef ClienteBO As List(Of ClienteBO))
      Try
         BDados.AbrirConexao()
         ' _acessoPermitido reads the user through BDados, so the connection has to be open before
         ' this check.
         If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar a Tabela de Cliente")
         ' The connection is closed after the check and reopened inside the scope. The saves then
         ' belong to the new transaction rather than to the connection opened earlier.
         BDados.FecharConexao()
         Using T As New TransactionScope(TransactionScopeOption.RequiresNew)
            BDados.AbrirConexao()
            For Each mClienteBO In ClienteBO
               If mClienteBO.FoiAtualizado Then
                  mClienteBO.DefinirBDados(BDados)
                  mClienteBO._salvar()
               End If
            Next
            ' If any _salvar throws, Complete is skipped, and disposing the scope rolls back every
            ' save in the batch.
            T.Complete()
         End Using
      Catch E As Exception
         Throw E
      Finally
         BDados.FecharConexao()

      End Try
   End Sub
   ''' <summary>
   ''' Single-object form of Salvar. Unlike the list form, it saves without checking FoiAtualizado.
   ''' </summary>
   Public Sub Salvar(ByRef ClienteBO As ClienteBO)
      Try
         BDados.AbrirConexao()
         If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar a Tabela de Cliente")
         BDados.FecharConexao()
         Using T As New TransactionScope(TransactionScopeOption.RequiresNew)
            BDados.AbrirConexao()
            ClienteBO.DefinirBDados(BDados)
            ClienteBO._salvar()
            T.Complete()
         End Using
      Catch E As Exception
         Throw E
      Finally
         BDados.FecharConexao()
      End Try
   End Sub
   ''' <summary>
   ''' Returns a blank ClienteBO bound to this class's BDados after the "Incluir" permission check.
   ''' The connection is closed again before the caller receives the object.
   ''' </summary>
   Public Function Novo() As ClienteBO
      Try
         BDados.AbrirConexao()
         If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir na Tabela de Cliente")
         Return New ClienteBO(BDados)
      Catch E As Exception
         Throw E
      Finally
         BDados.FecharConexao()
      End Try
   End Function
   ''' <summary>
   ''' Returns whatever _incluir returns. The include runs on the open connection without a
   ''' TransactionScope.
   ''' </summary>
   Public Function Incluir(ByRef Cliente As ClienteBO) As Integer
      Try
         BDados.AbrirConexao()
         If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir na Tabela de Cliente")
         Cliente.DefinirBDados(BDados)
         Return Cliente._incluir()
      Catch E As Exception
         Throw E
      Finally
         BDados.FecharConexao()
      End Try
   End Function
   Public Sub Alterar(ByRef Cliente As ClienteBO)
      Try
         BDados.AbrirConexao()
         If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar a Tabela de Cliente")
         Cliente.DefinirBDados(BDados)
         Cliente._alterar()
      Catch E As Exception
         Throw E
      Finally
         BDados.FecharConexao()
      End Try
   End Sub
   ''' <summary>
   ''' Each item is deleted inside one RequiresNew scope. A failure on any item leaves Complete
   ''' unreached, so none of the deletions are kept.
   ''' </summary>
   Public Sub Excluir(ByRef ClienteBO As List(Of ClienteBO), Optional ByVal IcSincronizando As Boolean = False) ' Object list overload. '
      Try
         BDados.AbrirConexao()
         If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir na Tabela de Cliente")
         BDados.FecharConexao()
         Using T As New TransactionScope(TransactionScopeOption.RequiresNew)
            BDados.AbrirConexao()
            For Each mClienteBO In ClienteBO
               mClienteBO.DefinirBDados(BDados)
               mClienteBO._excluir()
            Next
            T.Complete()
         End Using
      Catch E As Exception
         Throw E
      Finally
         BDados.FecharConexao()
      End Try
   End Sub
   Public Sub Excluir(ByRef ClienteBO As ClienteBO, Optional ByVal IcSincronizando As Boolean = False) ' Object overload. '
      Try
         BDados.AbrirConexao()
         If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir na Tabela de Cliente")
         BDados.FecharConexao()
         Using T As New TransactionScope(TransactionScopeOption.RequiresNew)
            BDados.AbrirConexao()
            ClienteBO.DefinirBDados(BDados)
            ClienteBO._excluir()
            T.Complete()
         End Using
      Catch E As Exception
         Throw E
      Finally
         BDados.FecharConexao()
      End Try
   End Sub
#End Region

   ''' <summary>
   ''' Lazily builds a user from the system-user name and password constants on first read and
   ''' caches it in _usuarioSistemaVO. Assigning a value replaces the cached one.
   ''' </summary>
   Public Property UsuarioSistemaVO As Comum.UsuarioVO
      Get
         If _usuarioSistemaVO Is Nothing Then
            _usuarioSistemaVO = New Comum.UsuarioVO
            _usuarioSistemaVO.NmUsuario = Constante.USUARIOSISTEMA
            _usuarioSistemaVO.DsSenha = Constante.SENHAUSUARIOSISTEMA
         End If
         Return _usuarioSistemaVO
      End Get
      Set(ByVal value As Comum.UsuarioVO)
         _usuarioSistemaVO = value
      End Set
   End Property

   ''' <summary>
   ''' Each call builds a fresh EmpenhoBP sharing this class's BDados and usuarioVO, so its queries
   ''' run on the connection this class has already opened. The factory methods below follow the
   ''' same pattern for their own types.
   ''' </summary>
   Private Function _empenhoBP() As EmpenhoBP
      Return New EmpenhoBP(BDados, usuarioVO)
   End Function

   Private Function _notaSaidaBP() As NotaSaidaBP
      Return New NotaSaidaBP(BDados, usuarioVO)
   End Function

   Private Function _veiculoBP() As VeiculoBP
      Return New VeiculoBP(BDados, usuarioVO)
   End Function

   Private Function _PessoaBP() As PessoaBP
      Return New PessoaBP(BDados, usuarioVO)
   End Function

   Private Function _CidadeBP() As CidadeBP
      Return New CidadeBP(BDados, usuarioVO)
   End Function
   Private Function _UFBP() As UFBP
      Return New UFBP(BDados, usuarioVO)
   End Function

   Private Function _BairroBP() As BairroBP
      Return New BairroBP(BDados, usuarioVO)
   End Function

   ''' <summary>
   ''' Only "Excluir" depends on the user record: it is allowed when FlCClienteE equals 1. The other
   ''' listed keys are always allowed, and any unlisted key throws instead of returning False. The
   ''' user is fetched through BDados, so callers must open the connection first.
   ''' </summary>
   Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
      Dim bRetorno As Boolean = False
      Dim mUsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
      Select Case dsMetodo
         Case "Consultar", "Alterar", "Incluir"
            bRetorno = True
         Case "Excluir"
            bRetorno = mUsuarioBO.FlCClienteE = 1
         Case "Imprimir"
            bRetorno = True
         Case "Importacao"
            bRetorno = True
         Case "Ic_PermitirExportacao"
            bRetorno = True
         Case Else
            Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo Cliente : {0}", dsMetodo & " procure o suporte técnico"))
      End Select
      Return bRetorno
   End Function

   ''' <summary>
   ''' Returns an empty string when the query yields no rows or both counts are zero. When a row has
   ''' both counts above zero, the later assignment wins, so the result is "conta a receber". A
   ''' later row can also overwrite an earlier row's text.
   ''' </summary>
   Public Function ConsultarVinculoCliente(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer)
      Dim mIClienteDAL As IClienteDAL = FabricaDeDados.FabricarClienteDAL
      Dim mDR As Data.Common.DbDataReader = Nothing
      Dim DsMensagem As String = String.Empty
      Try
         BDados.AbrirConexao()
         mDR = mIClienteDAL._consultarVinculoCliente(BDados, CdPessoaUsuaria, CdCliente)
         While mDR.Read()
            If mDR("QtNotaSaida") > 0 Then
               DsMensagem = "nota fiscal"
            End If
            If mDR("QtContaAReceber") > 0 Then
               DsMensagem = "conta a receber"
            End If
         End While
      Catch E As Exception
         Throw E
      Finally
         BDados.FecharConexao()
         If mDR IsNot Nothing Then
            mDR.Close()
         End If
      End Try
      Return DsMensagem
   End Function

   ''' <summary>
   ''' Unlike ObterCarCobDocliente and VerificarSeClientePodeReceberBrinde below, this method checks
   ''' a permission before delegating.
   ''' </summary>
   Public Function ObterClientePeloCgcCpf(ByVal CdCgcCpf As String) As ClienteBO
      Try
         BDados.AbrirConexao()
         If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar a Tabela de Cliente")
         Return _obterClientePeloCgcCpf(CdCgcCpf)
      Catch E As Exception
         Throw E
      Finally
         BDados.FecharConexao()
      End Try
   End Function

   Public Function ObterCarCobDocliente(ByVal CdFuncionario As String) As Integer
      Try
         BDados.AbrirConexao()
         Return _obterCarCobDocliente(CdFuncionario)
      Catch E As Exception
         Throw E
      Finally
         BDados.FecharConexao()
      End Try
   End Function

   Public Function ConsultarCliente(ByVal CdPessoaUsuaria As Integer, ByVal NmCliente As String, ByVal CdCgcCpf As String, ByVal NoSituacaoCredito As Integer) As List(Of CreditoClienteVO)
      Try
         BDados.AbrirConexao()
         If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar a Tabela de Cliente")
         Return _consultarCliente(CdPessoaUsuaria, NmCliente, CdCgcCpf, NoSituacaoCredito)
      Catch E As Exception
         Throw E
      Finally
         BDados.FecharConexao()
      End Try
   End Function

   Public Function ConsultarCreditoCliente(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal CdCgcCpf As String, ByVal NoSituacaoCredito As Integer) As List(Of CreditoClienteVO)
      Try
         BDados.AbrirConexao()
         If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar Crédito na Tabela de Cliente")
         Return _consultarCreditoCliente(CdPessoaUsuaria, CdCliente, CdCgcCpf, NoSituacaoCredito)
      Catch E As Exception
         Throw E
      Finally
         BDados.FecharConexao()
      End Try
   End Function

   ''' <summary>
   ''' Requires the "Consultar" permission, then delegates the update of the situation and limit to
   ''' _alterarCreditoDoCliente.
   ''' </summary>
   Public Sub AlterarCreditoDoCliente(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal NoSituacaoCredito As Integer,
                                      ByVal VlLimite As Decimal)
      Dim mIClienteDAL As IClienteDAL = FabricaDeDados.FabricarClienteDAL
      Try
         BDados.AbrirConexao()
         If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar Crédito na Tabela de Cliente")
         _alterarCreditoDoCliente(CdPessoaUsuaria, CdCliente, NoSituacaoCredito, VlLimite)
      Catch E As Exception
         Throw E
      Finally
         BDados.FecharConexao()
      End Try
   End Sub

   Public Function VerificarSeClientePodeReceberBrinde(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer) As Integer
      Try
         BDados.AbrirConexao()
         Return _VerificarSeClientePodeReceberBrinde(CdPessoaUsuaria, CdCliente)
      Catch E As Exception
         Throw E
      Finally
         BDados.FecharConexao()
      End Try
   End Function

   ''' <summary>
   ''' The ByRef outputs DsResultado, VlLimiteDisponivel, IcMostrarLimiteDisponivelNaNfce and
   ''' IcSemControleDeLimite are filled by _verificarCredito and passed straight back to the caller,
   ''' along with its Boolean result.
   ''' </summary>
   Public Function VerificarCredito(ByVal CdPessoaUsuaria As Integer, ByVal CdVeiculo As String, ByVal CdCliente As Integer,
                                    ByVal QtUnidade As Decimal,
                                    ByRef DsResultado As String,
                                    ByRef VlLimiteDisponivel As Decimal,
                                    ByRef IcMostrarLimiteDisponivelNaNfce As Boolean,
                                    ByRef IcSemControleDeLimite As Boolean) As Boolean
      Dim booRetorno As Boolean = True
      Try
         BDados.AbrirConexao()
         Return _verificarCredito(CdPessoaUsuaria, CdVeiculo, CdCliente, QtUnidade,
                                  DsResultado,
                                  VlLimiteDisponivel,
                                  IcMostrarLimiteDisponivelNaNfce,
                                  IcSemControleDeLimite)
      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
      End Try
   End Function

   ''' <summary>
   ''' Same pass-through as VerificarCredito, but for a vale. The IcVale flag and the three ByRef
   ''' outputs are handed to _verificarCreditoParaFazerVale unchanged.
   ''' </summary>
   Public Function VerificarCreditoParaFazerVale(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal IcVale As Boolean,
                                                 ByRef DsResultado As String,
                                                 ByRef VlLimiteDisponivel As Decimal,
                                                 ByRef IcSemControleDeLimite As Boolean) As Boolean
      Dim booRetorno As Boolean = True
      Try
         BDados.AbrirConexao()
         Return _verificarCreditoParaFazerVale(CdPessoaUsuaria, CdCliente, IcVale,
                                               DsResultado,
                                               VlLimiteDisponivel, IcSemControleDeLimite)
      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
      End Try
   End Function

   ''' <summary>
   ''' Loads the customer, then chooses a check by NoRestricaoDeVenda: 1 or 2 checks the per-product
   ''' restriction, 3 checks against the empenho, and 4 checks against the cost-center allowance.
   ''' Any other value performs no check and returns normally. A refusal surfaces as an exception.
   ''' </summary>
   Public Sub VendaDeProdutoPermitida(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal CdProduto As Integer, ByVal QtUnidade As Decimal,
                                      ByVal IdEmpenho As String,
                                      ByVal CdVeiculo As String, ByVal CdCentroDeCustoCliente As Integer)
      Dim mClienteBO As New ClienteBO(BDados)
      Try
         BDados.AbrirConexao()
         With mClienteBO
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdCliente = CdCliente
            ._consultar()
            If .NoRestricaoDeVenda = 1 Or .NoRestricaoDeVenda = 2 Then
               Me.VendaDeProdutoPermitidaControlePorRestricao(CdPessoaUsuaria, CdCliente, CdProduto, .NoRestricaoDeVenda)
            ElseIf .NoRestricaoDeVenda = 3 Then
               Me.VendaDeProdutoPermitidaControlePorEmpenho(CdPessoaUsuaria, CdCliente, CdProduto, IdEmpenho, QtUnidade)
            ElseIf .NoRestricaoDeVenda = 4 Then
               Me.VendaDeProdutoPermitidaControlePorCentroDeCusto(CdPessoaUsuaria, CdCliente, CdProduto, QtUnidade, CdVeiculo, CdCentroDeCustoCliente)
            End If
         End With
      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
      End Try
   End Sub

   ''' <summary>
   ''' Expects BDados to be open already, as it is when called from VendaDeProdutoPermitida.
   ''' </summary>
   Public Sub VendaDeProdutoPermitidaControlePorRestricao(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal CdProduto As Integer, ByVal NoRestricaoDeVenda As Integer)
      Dim mRestricaoDeVendaBO As New RestricaoDeVendaBO(BDados)
      With mRestricaoDeVendaBO
         .CdPessoaUsuaria = CdPessoaUsuaria
         .CdCliente = CdCliente
         .CdProduto = CdProduto
         ._consultar()
      End With
      ' In mode 1 a missing DsPermitirVenda allows the sale, and only the text "NÃO" blocks it. In
      ' mode 2 the numeric NoPermitirVenda decides, and 0 blocks the sale.
      If NoRestricaoDeVenda = 1 Then
         If mRestricaoDeVendaBO.DsPermitirVenda Is Nothing Then
         ElseIf mRestricaoDeVendaBO.DsPermitirVenda = "NÃO" Then
            Throw New Exception(" Venda não liberada para o produto código : " & CdProduto.ToString & ",verifique o campo permissão de venda no cadastro do cliente")
         End If
      ElseIf NoRestricaoDeVenda = 2 Then
         If mRestricaoDeVendaBO.NoPermitirVenda = 0 Then
            Throw New Exception(" Venda não liberada para o produto código : " & CdProduto.ToString & ",verifique o campo permissão de venda no cadastro do cliente")
         End If
      End If
   End Sub

   ''' <summary>
   ''' Compares the quantity already sold, plus the requested quantity, against the pending empenho
   ''' for the product and IdEmpenho. Both quantities come from helper BPs on the shared connection.
   ''' </summary>
   Public Sub VendaDeProdutoPermitidaControlePorEmpenho(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal CdProduto As Integer, ByVal IdEmpenho As String, ByVal QtUnidade As Decimal)
      Dim QtEmpenho As Decimal = _empenhoBP()._consultarQtEmpenhoPendenteProduto(CdPessoaUsuaria, CdCliente, CdProduto, IdEmpenho)
      Dim QtVenda As Decimal = _notaSaidaBP()._consultarQtVendaPendenteProduto(CdPessoaUsuaria, CdCliente, CdProduto, IdEmpenho)
      ' Zero empenho is reported first, before any quantity comparison.
      If QtEmpenho = 0 Then
         Throw New Exception("Não consta empenho para esse produto : " & CdProduto.ToString)
      ElseIf QtVenda + QtUnidade > QtEmpenho Then
         If QtVenda < QtEmpenho Then
            Throw New Exception("Não existe quantidade suficiente, Foi empenhado " + Format(QtEmpenho, "###,###,##0.0##") & " unidades desse produto, foi vendido " &
                     Format(QtVenda, "###,###,##0.0##") & ". Quantidade disponível " + Format(QtEmpenho - QtVenda, "###,###,##0.0##") + ".")
         Else
            Throw New Exception("Não existe quantidade disponível, Foi empenhado " + Format(QtEmpenho, "###,###,##0.0##") & " unidades desse produto, foi vendido " &
                     Format(QtVenda, "###,###,##0.0##") & ".")
         End If
      Else
         Throw New Exception("Foi empenhado " + Format(QtEmpenho, "###,###,##0.0##") & " unidades desse produto, foi vendido " &
                     Format(QtVenda, "###,###,##0.0##") & ",. Quantidade disponível : " + Format(QtEmpenho - QtVenda + QtUnidade, "###,###,##0.0##"))
      End If
   End Sub

   ''' <summary>
   ''' Checks the quantity the vehicle's cost center is allowed to buy of the product against what
   ''' that customer cost center has already bought.
   ''' </summary>
   Public Sub VendaDeProdutoPermitidaControlePorCentroDeCusto(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal CdProduto As Integer, ByVal QtUnidade As Decimal,
                                                              ByVal CdVeiculo As String, ByVal CdCentroDeCustoCliente As Integer)
      Dim QtPermitidaPorCentroDeCusto As Decimal = _veiculoBP()._consultarQtPermitidaPorCentroDeCusto(CdPessoaUsuaria, CdCliente, CdVeiculo, CdProduto)
      Dim QtVenda As Decimal = _notaSaidaBP()._consultarQtVendidaPorCentroDeCusto(CdPessoaUsuaria, CdCliente, CdCentroDeCustoCliente, CdProduto)
      ' A zero allowance is reported only when the sale would exceed it. This is unlike the
      ' empenho check, which tests for zero first.
      If QtVenda + QtUnidade > QtPermitidaPorCentroDeCusto Then
         If QtPermitidaPorCentroDeCusto = 0 Then
            Throw New Exception("Não consta permissão de venda para esse produto.")
         ElseIf QtVenda < QtPermitidaPorCentroDeCusto Then
            Throw New Exception("Não existe quantidade suficiente, Foi autorizado " + Format(QtPermitidaPorCentroDeCusto, "###,###,##0.0##") &
              " unidades desse produto, entretanto já foi vendido " + Format(QtVenda, "###,###,##0.0##") + ". Disponível " + Format(QtPermitidaPorCentroDeCusto - QtVenda, "###,###,##0.0##") + ".")
         Else
            Throw New Exception("Não existe quantidade disponível, Foi autorizado " + Format(QtPermitidaPorCentroDeCusto, "###,###,##0.0##") &
              " unidades desse produto, entretanto já foi vendido " + Format(QtVenda, "###,###,##0.0##") + ".")
         End If
      Else
         ' Even when the sale fits, it is refused with a warning once the amount left after the
         ' sale drops below 1000. Example: allowed 5000, sold 3500, requested 600 leaves 900, so
         ' the exception reports 900.000.
         If QtPermitidaPorCentroDeCusto - (QtVenda + QtUnidade) < 1000 Then
            Throw New Exception("Atenção, existem somente " & Format(QtPermitidaPorCentroDeCusto - (QtVenda + QtUnidade), "###,###,##0.000") & " unidades empenhadas para esse produto.")
         End If
      End If
   End Sub


   Public Function ObterClienteDaOrderDeServico(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoVenda As Integer, ByVal ConteudoCliente As String, ByRef CdVeiculo As String) As Integer
      ' A forma com que o Infor Capta o CLIENTE é diferente da forma com que o valor  salva o cliente
      ' Então esta função o Recebimento do Ciente será via String com divisão por linha   "#"
      Dim mClienteInforlubVO As New Comum.ClienteInforlubVO
      ' ConteudoCliente is a "#"-separated record read by fixed index: 1 name, 8 CNPJ/CPF, 11
      ' plate, 15 person type, 17 phone, 18 e-mail, 22 to 24 street, number and complement, 25
      ' CdEp, 26 district, 27 city, 28 UF. Fewer than 29 fields makes the indexing throw.
      Dim mCliente() As String = ConteudoCliente.Split("#")
      Dim cdCliente As Integer
      Dim mClientes As List(Of PessoaBO)
      Try
         BDados.AbrirConexao()
         ' PESQUISAR PELO NUMERO DO CNPJ 
         Dim mClienteBO As ClienteBO = _obterClientePeloCgcCpf(mCliente(8).Trim)
         ' If no customer has this document, a Pessoa with the same document is searched. One
         ' match reuses its CdPessoa, several matches abort, and none leaves CdPessoa unset.
         If mClienteBO Is Nothing Then
            mClienteBO = New ClienteBO(BDados)
            mClientes = _PessoaBP()._consultar(0, mCliente(8).Trim, "", "", "", "", "")
            If mClientes.Count = 1 Then
               mClienteBO.CdPessoa = mClientes(0).CdPessoa
            ElseIf mClientes.Count > 1 Then
               Throw New Exception(" ENTRAR EM CONTATO COM SUPORTE TÉCNICO, EXISTE DUPLICIDADE NA TABELA PESSOA CÓDIGO: " & mClientes(0).CdPessoa)
            End If
            With mClienteBO
               .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
               .CdPessoa = mClienteBO.CdPessoa
               .NmCliente = mCliente(1).Trim
               ' Integer.Parse throws when field 15 is not numeric, before anything is included.
               .NoTipoPessoa = Integer.Parse(mCliente(15).Trim)
               .CdCgcCpf = mCliente(8).Trim
               .CdEp = mCliente(25).Trim
               .CdTelefone = mCliente(17).Trim
               .NoTipoPessoa = mCliente(15).Trim
               Dim mUF As New List(Of UFBO)
               ' The lookup chain runs UF, then city within that UF, then district within that
               ' city. Each step runs only if the previous step found something, and the first
               ' match is used for both the main and billing address.
               mUF = _UFBP()._consultar(0, 0, "", mCliente(28).Trim())
               If mUF.Count > 0 Then
                  .CdUF = mUF(0).CdUF
                  .CdUfCob = mUF(0).CdUF
               End If
               Dim mCidade As New List(Of CidadeBO)
               If mUF.Count > 0 Then mCidade = _CidadeBP()._consultar(0, mUF(0).CdUF, mCliente(27).Trim, "")
               If mCidade.Count > 0 Then
                  .CdCidade = mCidade(0).CdCidade
                  .CdCidadeCob = mCidade(0).CdCidade
               End If
               Dim mBairro As New List(Of BairroBO)
               ' The district name is accent-stripped and wrapped in "%" so that the lookup
               ' matches it as a substring. Several districts can match, and only the first is
               ' taken.
               If mCidade.Count > 0 Then mBairro = _BairroBP()._consultar(0, "%" & ValidarCampo.RemoveAcentos(mCliente(26).Trim) & "%", mCidade(0).CdCidade, "") 'BUSCAR o BAIRRO QUE MAIS COMBINA COM O ENDEREÇO (POSSIVELMENTE EXISTE PROBLEMAS JA QUE EXISTE LIXO NO BD)
               If mBairro.Count > 0 Then
                  .CdBairro = mBairro(0).CdBairro
                  .CdBairroCob = mBairro(0).CdBairro
               End If
               '------------------------------ define o TIPO de LOGRADOURO
               .CdTipoLogradouro = 8
               ' Billing address fields copy the main address because the record carries only one
               ' address.
               .CdTipoLogradouroCob = 8
               .NmLogradouro = mCliente(22).Trim
               .NmLogradouroCob = mCliente(22).Trim
               .NoImovel = mCliente(23).Trim
               .NoImovelCob = mCliente(23).Trim
               .DsComplemento = mCliente(24).Trim
               .DsComplementoCob = mCliente(24).Trim
               .NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir
               .NoTipoEnvioNF = 1
               .CdPag = 0
               .NoSituacaoCredito = 1
               .NoTipoPagamento = 1
               .DsEMail = mCliente(18).Trim
               ' The new customer is written directly with _incluir and no TransactionScope. Its
               ' returned code becomes the result.
               cdCliente = ._incluir()
            End With
         Else
            cdCliente = mClienteBO.CdCliente
         End If
         ' Tratar o VEICULO
         If mCliente(11).Trim <> "" Then
            ' Hyphens are removed and one is reinserted after the third character. Example:
            ' "ABC-1234" becomes "ABC1234", then "ABC-1234", and "ABC1D23" becomes "ABC-1D23". A
            ' plate shorter than three characters makes Substring throw.
            Dim mPlaca As String = mCliente(11).Replace("-", "").Trim
            Dim mP1 As String = mPlaca.Substring(0, 3)
            Dim mP2 As String = mPlaca.Substring(3)
            mPlaca = mP1 & "-" & mP2
            _incluirVeiculo(CdPessoaUsuaria, mPlaca, cdCliente, CdTipoVenda)
            ' CdVeiculo is written back to the caller only when the record has a plate. Otherwise
            ' it keeps the value the caller passed in.
            CdVeiculo = mPlaca
         End If
      Catch E As Exception
         Throw E
      Finally
         BDados.FecharConexao()
      End Try
      Return cdCliente
   End Function
#Region "Restrição Venda Produto"

   ''' <summary>
   ''' Overload without a product code. Which restrictions it saves is decided by the private
   ''' _salvarRestricaoDeVenda with the same parameters.
   ''' </summary>
   Public Sub SalvarRestricaoDeVenda(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer)
      Try
         BDados.AbrirConexao()
         _salvarRestricaoDeVenda(CdPessoaUsuaria, CdCliente)
      Catch E As Exception
         Throw E
      Finally
         BDados.FecharConexao()
      End Try
   End Sub

   ''' <summary>
   ''' Returns the RestricaoDeVendaBO produced by the private overload for this customer and
   ''' product. NoPermitirVenda is the flag that mode 2 of
   ''' VendaDeProdutoPermitidaControlePorRestricao tests against 0.
   ''' </summary>
   Public Function SalvarRestricaoDeVenda(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal CdProduto As Integer,
                               ByVal NoPermitirVenda As Integer) As RestricaoDeVendaBO
      Try
         BDados.AbrirConexao()
         Return _salvarRestricaoDeVenda(CdPessoaUsuaria, CdCliente, CdProduto, NoPermitirVenda)
      Catch E As Exception
         Throw E
      Finally
         BDados.FecharConexao()
      End Try
   End Function

   ''' <summary>
   ''' Removes the restriction for one product. Like the rest of this region, it performs no
   ''' permission check.
   ''' </summary>
   Public Sub ExcluirRestricaoDeVenda(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal CdProduto As Integer)
      Try
         BDados.AbrirConexao()
         _excluirRestricaoDeVenda(CdPessoaUsuaria, CdCliente, CdProduto)
      Catch E As Exception
         Throw E
      Finally
         BDados.FecharConexao()
      End Try
   End Sub

   ''' <summary>
   ''' Overload without a product code. Its scope is decided by the private _excluirRestricaoDeVenda
   ''' it calls.
   ''' </summary>
   Public Sub ExcluirRestricaoDeVenda(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer)
      Try
         BDados.AbrirConexao()
         _excluirRestricaoDeVenda(CdPessoaUsuaria, CdCliente)
      Catch E As Exception
         Throw E
      Finally
         BDados.FecharConexao()
      End Try
   End Sub

   ''' <summary>
   ''' Returns the RestricaoDeVendaBO that the private lookup yields for the customer and product.
   ''' The connection is closed in Finally after the result is evaluated.
   ''' </summary>
   Public Function ObterRestricaoDeVenda(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal CdProduto As Integer) As RestricaoDeVendaBO
      Try
         BDados.AbrirConexao()
         Return _obterRestricaoDeVenda(CdPessoaUsuaria, CdCliente, CdProduto)
      Catch E As Exception
         Throw E
      Finally
         BDados.FecharConexao()
      End Try
   End Function

#End Region

End Class
