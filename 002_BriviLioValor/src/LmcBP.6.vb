' Maintains LmcBO records: permission-checked save, insert, update and delete, plus generating a
' day's LMC for every product, reconciling pipe-system differences into kardex loss and gain
' entries, turning an in-progress LMC into a final one, and removing a day's LMC. Every public
' member opens the shared BDados connection and closes it in a Finally block. Multi-step writes
' run inside a TransactionScope with RequiresNew, so they commit only when Complete is reached.
' The private accessors build collaborating BP objects on the same BDados and usuarioVO, so their
' work uses this class's connection and user. Generation cleans kardex data and recalculates
' pipe-system stock before it builds any per-product record.
Imports System.Transactions

Partial Public Class LmcBP

    ''' <summary>
    ''' Saves a batch inside one new transaction, so either every changed item is written or, if an
    ''' exception escapes, none is.
    ''' </summary>
    Public Sub Salvar(ByRef LmcBO As List(Of LmcBO))
        Try
            BDados.AbrirConexao()
            ' The connection is open while the permission check runs because _acessoPermitido
            ' loads the user through BDados.
            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            ' The permission connection is closed before the scope is created, and a fresh one is
            ' opened inside it, so the saves run under the new ambient transaction rather than on
            ' a connection opened outside it.
            BDados.FecharConexao()

            Using transacao As New TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each LmcBOForEach As LmcBO In LmcBO
                    ' Items whose FoiAtualizado flag is False are skipped, so saving an unchanged
                    ' list writes nothing.
                    If LmcBOForEach.FoiAtualizado = True Then
                        LmcBOForEach.DefinirBDados(BDados)
                        LmcBOForEach._salvar()
                    End If
                Next

                ' Without Complete, disposing the scope at End Using rolls back every _salvar in
                ' the loop. That also happens when an exception leaves the Using block early.
                transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs even after the Using block has ended, so the connection opened inside the scope
            ' is always released.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item form of the batch save. It follows the same check, close, scope and reopen
    ''' order, but it saves the item without testing FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef LmcBO As LmcBO)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            BDados.FecharConexao()

            Using transacao As New TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                LmcBO.DefinirBDados(BDados)
                LmcBO._salvar()

                transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#Region "Novo"
    ''' <summary>
    ''' Requires "Alterar" permission, then returns a new LmcBO bound to BDados. The connection is
    ''' closed again before the caller uses the object.
    ''' </summary>
    Public Function Novo() As LmcBO
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Return New LmcBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
#End Region
#Region "Incluir"
    ''' <summary>
    ''' Insert without a TransactionScope. It returns the Integer that Lmc._incluir produces, and
    ''' the connection stays open only while the insert runs.
    ''' </summary>
    Public Function Incluir(ByRef Lmc As LmcBO) As Integer
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Incluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

            Lmc.DefinirBDados(BDados)
            Return Lmc._incluir

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
#End Region

#Region "Alterar"
    ''' <summary>
    ''' Update without a TransactionScope, so _alterar's changes are not tied to any other
    ''' operation.
    ''' </summary>
    Public Sub Alterar(ByRef Lmc As LmcBO)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            Lmc.DefinirBDados(BDados)
            Lmc._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Deletes every item in the list within one new transaction. An exception from any _excluir
    ''' undoes the deletions already made in the loop.
    ''' </summary>
    Public Sub Excluir(ByRef LmcBO As List(Of LmcBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            BDados.FecharConexao()

            Using transacao As New TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each LmcBOForEach As LmcBO In LmcBO
                    LmcBOForEach.DefinirBDados(BDados)
                    LmcBOForEach._excluir()
                Next
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item delete with the same permission, scope and connection order as the batch form.
    ''' </summary>
    Public Sub Excluir(ByRef LmcBO As LmcBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            BDados.FecharConexao()

            Using transacao As New TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                LmcBO.DefinirBDados(BDados)
                LmcBO._excluir()

                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#Region "BancosPadroes"
    ''' <summary>
    ''' Each accessor builds a new instance on every call and stores it in the backing field. Two
    ''' calls in one method therefore work on different objects that share BDados and usuarioVO.
    ''' </summary>
    Private Function ProdutoBP() As ProdutoBP
        _ProdutoBP = New ProdutoBP(BDados, usuarioVO)
        Return _ProdutoBP
    End Function
    Private Function KardexBP() As KardexBP
        _kardexBP = New KardexBP(BDados, usuarioVO)
        Return _kardexBP
    End Function
    Private Function TanqueBP() As TanqueBP
        _TanqueBP = New TanqueBP(BDados, usuarioVO)
        Return _TanqueBP
    End Function
    Private Function SisTubulacaoBP() As SisTubulacaoBP
        _sisTubulacaoBP = New SisTubulacaoBP(BDados, usuarioVO)
        Return _sisTubulacaoBP
    End Function
    Private Function EstoqueSisTubulacaoBP() As EstoqueSisTubulacaoBP
        _EstoqueSisTubulacaoBP = New EstoqueSisTubulacaoBP(BDados, usuarioVO)
        Return _EstoqueSisTubulacaoBP
    End Function
    Private Function DescargaBP() As DescargaBP
        _DescargaBP = New DescargaBP(BDados, usuarioVO)
        Return _DescargaBP
    End Function
    Private Function AbastecimentoBP() As AbastecimentoBP
        _AbastecimentoBP = New AbastecimentoBP(BDados, usuarioVO)
        Return _AbastecimentoBP
    End Function
    Private Function BicoBP() As BicoBP
        _BicoBP = New BicoBP(BDados, usuarioVO)
        Return _BicoBP
    End Function
    Private Function EstoqueLmcBP() As EstoqueLMCBP
        _EstoqueLmcBP = New EstoqueLMCBP(BDados, usuarioVO)
        Return _EstoqueLmcBP
    End Function

    ''' <summary>
    ''' Unlike the accessors above, this keeps no field and returns a fresh FechamentoDiarioBP each
    ''' time.
    ''' </summary>
    Private Function _fechamentoDiarioBP() As FechamentoDiarioBP
        Return New FechamentoDiarioBP(BDados, usuarioVO)
    End Function

#End Region
    ''' <summary>
    ''' Maps an operation name to a permission flag. The five names listed return True, and any
    ''' other name raises ErroGenericoException instead of returning.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim icPermitido As Boolean = False
        ' The user lookup receives BDados, so callers open the connection before calling this
        ' method.
        Dim usuarioLogado As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        Select Case dsMetodo
            Case "Consultar"
                icPermitido = True
            Case "Incluir"
                icPermitido = True
            Case "Alterar"
                icPermitido = True
            Case "Excluir"
                icPermitido = True
            Case "Impremir"
                icPermitido = True
            ' The message appends the requested name, for example "Apagar", followed by the
            ' support text.
            Case Else

                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return icPermitido
    End Function


    ''' <summary>
    ''' Passes the book header data straight to the data layer's _incluirTermoLMC on the open
    ''' connection. There is no permission check and no transaction.
    ''' </summary>
    Public Sub IncluirTermoLMC(ByVal NoLivro As Integer, ByVal QtPaginas As Integer, ByVal NoPaginaInicial As Integer, ByVal NoPaginaFinal As Integer,
                               ByVal NmCombustivel As String, ByVal NmPessoa As String, ByVal DsEndereco As String, ByVal NmCidade As String,
                               ByVal NmUF As String, ByVal CdCgcCpf As String, ByVal CdIEstRg As String,
                               ByVal NmDistribuidora As String, ByVal QtCapacidadeTanque As Decimal,
                               ByVal DsDataAberturaExtenso As String, ByVal DsDataFechamentoExtenso As String)

        Dim lmcDAL As ILmcDAL = FabricaDeDados.FabricarLmcDAL
        Try
            BDados.AbrirConexao()
            lmcDAL._incluirTermoLMC(BDados, NoLivro, QtPaginas, NoPaginaInicial, NoPaginaFinal, NmCombustivel, NmPessoa, DsEndereco, NmCidade,
                                    NmUF, CdCgcCpf, CdIEstRg, NmDistribuidora, QtCapacidadeTanque,
                                    DsDataAberturaExtenso, DsDataFechamentoExtenso)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Reports whether an LMC already covers the delivery date. It compares that date with the date
    ''' of the last LMC for the user company.
    ''' </summary>
    Public Function FeitoLMCNaDataDeEntregaDessaNota(ByVal CdPessoaUsuaria As Integer, ByVal DtEntrega As Date) As Boolean
        Dim lmcDAL As ILmcDAL = FabricaDeDados.FabricarLmcDAL
        Try
            BDados.AbrirConexao()
            Dim DtUltimoLmc As Date = lmcDAL._obterDataUltimoLmc(BDados, CdPessoaUsuaria)
            ' The comparison is inclusive. If the last LMC is on day 10, a delivery on day 10
            ' gives True and a delivery on day 11 gives False.
            If DtEntrega <= DtUltimoLmc Then Return True Else Return False

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Wrapper that opens the connection around the data layer's _obterDataUltimoLmc.
    ''' </summary>
    Public Function ObterDataUltimoLmc(ByVal CdPessoaUsuaria As Integer) As Date
        Dim lmcDAL As ILmcDAL = FabricaDeDados.FabricarLmcDAL
        Try
            BDados.AbrirConexao()
            Return lmcDAL._obterDataUltimoLmc(BDados, CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Builds and saves one LMC per product for DtLmc, then records LMC stock and recalculates and
    ''' validates pipe-system stock. It returns False as soon as a step reports failure, and it
    ''' throws on pending fuelling or failed validation.
    ''' </summary>
    Public Function GerarLmcParaTodosProdutos(ByVal CdPessoaUsuaria As Integer, ByRef DtLmc As Date,
                                              ByRef IcIgnorarEstoqueAcimaCapacidadeTanque As Boolean,
                                              ByRef IcPerguntarDiferencaAcimaPermitido As Boolean, ByRef DsResultado As String) As Boolean
        Dim lmcDal As ILmcDAL = FabricaDeDados.FabricarLmcDAL
        Dim ListaProdutos As New List(Of ProdutoBO)
        Dim ProdutoBO As New ProdutoBO(BDados)
        Dim Resultado As Boolean = True
        Dim DsMsg As String = String.Empty
        Dim DataInicial As Date

        ' Loss and gain kardex entries for the date are removed first, so regenerating the same
        ' day does not add them twice.
        If KardexBP.ExcluirPerdasESobrasDoKardex(CdPessoaUsuaria, DtLmc) = False Then
            Return False
        End If

        ' Recalculation starts the day after the last management closing. For example, a closing
        ' on day 5 gives day 6 as DataInicial.
        DataInicial = _fechamentoDiarioBP.ObterDataDoUltimoFechamentoGerencial(CdPessoaUsuaria).AddDays(1)

        ' These preparation calls run before the Try block, each through its own accessor, before
        ' this method opens the connection.
        EstoqueSisTubulacaoBP.CalcularEstoqueSisTubulacao(CdPessoaUsuaria, DataInicial, DtLmc, True)
        KardexBP.ExcluirKardexDasDiferencasDoLmc(CdPessoaUsuaria, DtLmc)

        ' The product list drives the loop below, and each product gets its own LmcBO.
        ListaProdutos = ProdutoBP.Consultar(CdPessoaUsuaria, 0, 0, "", "", 0, 1, -1, "", False, "")

        Dim QtAbastecimentoPendente As Decimal = AbastecimentoBP.QuantidadeAbastecimentoPendente(CdPessoaUsuaria, DtLmc)
        ' Any pending fuelling quantity above zero blocks generation. The message includes the
        ' number of litres, for example "Existe 12,5 litro(s)".
        If QtAbastecimentoPendente > 0 Then
            Throw New Exception(" Existe  " & QtAbastecimentoPendente.ToString & " litro(s) de abastecimento pentende, então não é permitido gerar o LMC com abastecimento pendente")
        End If

        Try
            BDados.AbrirConexao()
            For Each ProdutoBOForEach As ProdutoBO In ListaProdutos
                ' LmcBO is a class member, not a local. It is rebound for each product and then
                ' passed to every helper below.
                LmcBO = New LmcBO(BDados)
                LmcBO.CdPessoaUsuaria = ProdutoBOForEach.CdPessoaUsuaria
                LmcBO.CdProduto = ProdutoBOForEach.CdProduto
                LmcBO.DtLmc = DtLmc

                ' The helpers run in this order because each one fills values that the next one
                ' reads. Previous balances feed purchases, purchases feed received and available
                ' volume, and the result leads to sales and book stock. A False from any helper
                ' returns False for the whole method at once.
                If _buscaValoresIniciaisDoLmcAnterior(LmcBO) = False Then
                    Return False
                End If

                If _buscaCompras(LmcBO) = False Then
                    Return False
                End If

                If _calculaVolumeRecebidoEDisponivel(LmcBO) = False Then
                    Return False
                End If

                If _buscaVendaDoDiaPorBico(LmcBO) = False Then
                    Return False
                End If

                If _calculaVendaDoDia(LmcBO) = False Then
                    Return False
                End If

                If _calculaEstoqueEscritural(LmcBO) = False Then
                    Return False
                End If

                ' The result of _obterPrecos is not tested, so unlike the neighbouring steps it
                ' cannot stop generation.
                _obterPrecos(LmcBO)
                If _calculaVendaEmMoedaNoDia(LmcBO) = False Then
                    Return False
                End If

                If _calculaVendaEmMoedaNoMes(LmcBO) = False Then
                    Return False
                End If

                ' If the closing-stock calculation returns False, only this product is skipped: it
                ' is not saved, and the loop moves to the next product.
                If _calcularEstoqueDeFechamento(LmcBO, IcIgnorarEstoqueAcimaCapacidadeTanque, IcPerguntarDiferencaAcimaPermitido) = False Then
                    Continue For
                End If

                With LmcBO
                    ' The kardex purchase total and both option flags are copied onto the record
                    ' just before _salvar stores it.
                    .QtComprasNoKardex = KardexBP._comprasNoKardex(ProdutoBOForEach.CdPessoaUsuaria, ProdutoBOForEach.CdProduto, DtLmc)
                    .IcIgnorarEstoqueAcimaCapacidadeTanque = IcIgnorarEstoqueAcimaCapacidadeTanque
                    .IcPerguntarDiferencaAcimaPermitido = IcPerguntarDiferencaAcimaPermitido
                    ._salvar()
                End With
            Next
            ' The per-product saves run outside any TransactionScope, so each _salvar is written
            ' on its own before the transactional part begins.
            BDados.FecharConexao()

            ' The stock insertion, recalculation and validation that follow commit together or not
            ' at all.
            Using transacao As New TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                EstoqueLmcBP._incluirEstoqueLmc(CdPessoaUsuaria, DtLmc)

                ' Returning False from inside the Using block disposes the scope without Complete,
                ' which rolls back the LMC stock just inserted.
                If _calcularEstoqueSistemaTubulacao(CdPessoaUsuaria, False, Date.MinValue) = False Then
                    Return False
                End If

                ' A validation failure is raised with the message filled in by
                ' _validarEstoqueSisTubulacaoELmc, and the scope then rolls back.
                If _validarEstoqueSisTubulacaoELmc(CdPessoaUsuaria, DtLmc, DsMsg) = False Then
                    Throw New Exception(DsMsg)

                End If
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        ' Resultado keeps its initial True, so reaching this line means every step passed.
        Return Resultado
    End Function

    ''' <summary>
    ''' Applies the user's chosen difference for one in-progress LMC to each pipe system of its
    ''' product. It checks the result against tank capacity and asks for confirmation when signs
    ''' disagree, records a kardex loss or gain, reduces the system's outstanding difference and
    ''' saves the in-progress record, all in one transaction.
    ''' </summary>
    Public Sub CalcularSisTubulacao(ByRef LmcEmAndamentoBO As LmcEmAndamentoBO)
        Dim TempDiferenca As Double
        Dim QtTanque As Integer
        Dim EstoqueTanque As Double
        Dim EstoqueEscriturado As Double
        Dim KardexBO As New KardexBO(BDados)
        Dim ListaSistemaTubulacao As New List(Of SisTubulacaoBO)
        Dim SisTubulacaoBOAuxiliar As New SisTubulacaoBO(BDados)

        Try
            ' DsTanques must hold a number. Its trimmed text is converted implicitly to Integer
            ' and selects which numbered tank properties are written.
            QtTanque = LmcEmAndamentoBO.DsTanques.Trim

            Dim icDiferencaAdicionada As Boolean

            Using transacao As New TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ListaSistemaTubulacao = SisTubulacaoBP._sistemasDeTubulacaoDoProduto(LmcEmAndamentoBO.CdPessoaUsuaria, LmcEmAndamentoBO.CdProduto,
                                                                                     LmcEmAndamentoBO.DtLmc, LmcEmAndamentoBO.CdSisTubulacao)

                For Each SisTubulacaoBOForEach As SisTubulacaoBO In ListaSistemaTubulacao

                    ' Inside the loop the tank names are written through CallByName to
                    ' "NmEstFecTanq" plus the unpadded tank number. Tank 3 targets NmEstFecTanq3,
                    ' and tank 12 targets NmEstFecTanq12.
                    TempDiferenca = 0
                    'Pegando os tanques ligados ao sistema de tubulação e validando  a alteração
                    CallByName(LmcEmAndamentoBO, "NmEstFecTanq" & Format(QtTanque, "##"), vbLet, _tanquesLigadosAoSistemaDeTubulacao(SisTubulacaoBOForEach.CdPessoaUsuaria, SisTubulacaoBOForEach.CdSisTubulacao))

                    ' faz o calculo do estque contabil 
                    TempDiferenca = (LmcEmAndamentoBO.QtEstoqueSisTubulacaoAntesAlteracao * (Contexto.EmpresaUsuariaBO.TxMaxPerdaSobra / 100)) - 1
                    ' The tolerance is the stock times TxMaxPerdaSobra percent, minus 1. With
                    ' stock 10000 and a rate of 0.6 it is 59. A system difference of +40 is within
                    ' it and is used as is, giving 10040. A difference of -80 is beyond it, so
                    ' only 59 is subtracted, giving 9941.
                    If SisTubulacaoBOForEach.QtDiferenca >= 0 Then
                        If Math.Abs(SisTubulacaoBOForEach.QtDiferenca) < TempDiferenca Then
                            TempDiferenca = SisTubulacaoBOForEach.QtDiferenca
                            icDiferencaAdicionada = True
                        Else
                            icDiferencaAdicionada = False
                        End If
                        EstoqueEscriturado = LmcEmAndamentoBO.QtEstoqueSisTubulacaoAntesAlteracao + TempDiferenca
                        ' A positive difference is passed in the first argument of _buscarEstoque
                        ' and a negative one in the second, with the other argument set to zero.
                        EstoqueTanque = _buscarEstoque(EstoqueEscriturado, 0)

                    Else
                        If Math.Abs(SisTubulacaoBOForEach.QtDiferenca) < TempDiferenca Then
                            TempDiferenca = Math.Abs(SisTubulacaoBOForEach.QtDiferenca)
                            icDiferencaAdicionada = True
                        Else
                            icDiferencaAdicionada = False
                        End If
                        EstoqueEscriturado = LmcEmAndamentoBO.QtEstoqueSisTubulacaoAntesAlteracao - TempDiferenca
                        EstoqueTanque = _buscarEstoque(0, EstoqueEscriturado)
                    End If

                    ' The capacity check runs only when the tanks' summed capacity is above zero.
                    ' The error names the connected tanks and shows both figures without decimals.
                    If SisTubulacaoBOForEach.SomaDeQtCapacidade > 0 Then
                        If EstoqueTanque > SisTubulacaoBOForEach.SomaDeQtCapacidade Then
                            Throw New Exception("A quantidade de combustível em estoque ultrapassou a capacidade do :" & _tanquesLigadosAoSistemaDeTubulacao(SisTubulacaoBOForEach.CdPessoaUsuaria, SisTubulacaoBOForEach.CdSisTubulacao) & ". Estoque:" & Format(EstoqueTanque, "###,###,##0") & ", capacidade:" & Format(SisTubulacaoBOForEach.SomaDeQtCapacidade, "###,###,##0") & ".")
                        End If
                    End If
                    ' EstoqueTanque is replaced here by the stock plus the user-entered
                    ' QtDiferencaAConsiderar. The tolerance-based value above is used only for the
                    ' capacity check. Decimal.Parse throws if the entered text is not a number.
                    EstoqueTanque = LmcEmAndamentoBO.QtEstoqueSisTubulacaoAntesAlteracao + Decimal.Parse(LmcEmAndamentoBO.QtDiferencaAConsiderar)

                    ' QtDiferenca ends up equal to the parsed entered difference.
                    LmcEmAndamentoBO.QtDiferenca = EstoqueTanque - LmcEmAndamentoBO.QtEstoqueSisTubulacaoAntesAlteracao

                    ' The prompt appears only for opposite signs where the LMC difference exceeds
                    ' 30 and the two magnitudes differ by more than 30. For a system value of +50
                    ' and an LMC value of -40 no prompt appears, because the gap is 10. For +100
                    ' and -40 it appears, because the gap is 60.
                    If SisTubulacaoBOForEach.QtDiferenca > 0 AndAlso LmcEmAndamentoBO.QtDiferenca < 0 And Math.Abs(LmcEmAndamentoBO.QtDiferenca) > 30 AndAlso Math.Abs(Math.Abs(SisTubulacaoBOForEach.QtDiferenca) - Math.Abs(LmcEmAndamentoBO.QtDiferenca)) > 30 Then

                        ' No is the default button. Answering No throws, which rolls back
                        ' everything this scope has written so far.
                        If MsgBox("Na conciliação foi identificado diferença positiva, o LMC está sendo fechado com uma diferença negativa, deseja continuar?",
                                  MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.Question,
                                  "Continuar?") = MsgBoxResult.No Then

                            Throw New Exception("Na conciliação foi identificado diferença positiva, o LMC está sendo fechado com uma diferença negativa, tente novamente, se o problema persistir solicite orientação ao suporte técnico")
                        End If
                    ElseIf SisTubulacaoBOForEach.QtDiferenca < 0 AndAlso LmcEmAndamentoBO.QtDiferenca > 0 And Math.Abs(LmcEmAndamentoBO.QtDiferenca) > 30 AndAlso Math.Abs(Math.Abs(SisTubulacaoBOForEach.QtDiferenca) - Math.Abs(LmcEmAndamentoBO.QtDiferenca)) > 30 Then
                        If MsgBox("Na conciliação foi identificado diferença negativa, o LMC está sendo fechado com uma diferença positiva, deseja continuar?",
                                  MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.Question,
                                  "Continuar?") = MsgBoxResult.No Then

                            Throw New Exception("Na conciliação foi identificado diferença negativa, o LMC está sendo fechado com uma diferença positiva, tente novamente, se o problema persistir solicite orientação ao suporte técnico")
                        End If

                    End If
                    ' A positive difference is recorded as Sobra and a negative one as Perda. A
                    ' zero difference writes no kardex movement.
                    If LmcEmAndamentoBO.QtDiferenca > 0 Then
                        With KardexBO
                            .Limpar()
                            .CdPessoaUsuaria = SisTubulacaoBOForEach.CdPessoaUsuaria
                            .CdKardex = LmcEmAndamentoBO.CdKardex
                            .CdProduto = SisTubulacaoBOForEach.CdProduto
                            .CdAlmoxarifado = 1
                            .CdSisTubulacao = SisTubulacaoBOForEach.CdSisTubulacao
                            .DtMovimento = LmcEmAndamentoBO.DtLmc
                            .CdTipoMovimentoKardex = Enumerador.TipoMovimentoKardex.Sobra
                            .QtUnidade = LmcEmAndamentoBO.QtDiferenca
                            .VlUnitario = 0
                            .CdTipoKardex = Enumerador.TipoKardex.ProdutoPVenda

                            ' A new kardex entry's code is stored back on the in-progress record.
                            ' A later call for the same record then updates that entry instead of
                            ' inserting another.
                            If LmcEmAndamentoBO.CdKardex = 0 Then
                                LmcEmAndamentoBO.CdKardex = ._incluir()

                            Else
                                ._alterar()
                            End If
                        End With
                    ElseIf LmcEmAndamentoBO.QtDiferenca < 0 Then
                        With KardexBO
                            .Limpar()
                            .CdPessoaUsuaria = SisTubulacaoBOForEach.CdPessoaUsuaria
                            .CdKardex = LmcEmAndamentoBO.CdKardex
                            .CdProduto = SisTubulacaoBOForEach.CdProduto
                            .CdAlmoxarifado = 1
                            .CdSisTubulacao = SisTubulacaoBOForEach.CdSisTubulacao
                            .DtMovimento = LmcEmAndamentoBO.DtLmc
                            .CdTipoMovimentoKardex = Enumerador.TipoMovimentoKardex.Perda
                            ' Perda quantities are stored as positive values. For example, a
                            ' difference of -25 is written as 25.
                            .QtUnidade = LmcEmAndamentoBO.QtDiferenca * -1
                            .VlUnitario = 0
                            .CdTipoKardex = Enumerador.TipoKardex.ProdutoPVenda
                            If LmcEmAndamentoBO.CdKardex = 0 Then
                                LmcEmAndamentoBO.CdKardex = ._incluir()
                            Else
                                ._alterar()
                            End If
                        End With

                    End If

                    ' The system's stored difference is reloaded and then reduced by the amount
                    ' now booked. For example, 50 outstanding minus 40 booked leaves 10.
                    With SisTubulacaoBOAuxiliar
                        .CdPessoaUsuaria = SisTubulacaoBOForEach.CdPessoaUsuaria
                        .CdSisTubulacao = SisTubulacaoBOForEach.CdSisTubulacao
                        ._consultar()
                        .QtDiferenca = .QtDiferenca - LmcEmAndamentoBO.QtDiferenca
                        ._alterar()
                    End With

                    ' The tank-number property chosen from DsTanques receives the closing stock,
                    ' using the same naming rule as the tank names.
                    CallByName(LmcEmAndamentoBO, "QtEstFecTanq" & Format(QtTanque, "##"), vbLet, EstoqueTanque)

                    With LmcEmAndamentoBO
                        .DefinirBDados(BDados)
                        ._salvar()
                    End With
                Next

                ' Kardex, pipe-system and in-progress changes for all systems commit only here.
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Turns an in-progress LMC into a saved LmcBO and updates stock figures. The in-progress
    ''' record is deleted inside the same transaction, so it is removed only if the whole conversion
    ''' commits.
    ''' </summary>
    Public Function GerarLmcEmAndamento(LmcEmAndamentoBO As LmcEmAndamentoBO) As Boolean
        Dim lmcDal As ILmcDAL = FabricaDeDados.FabricarLmcDAL
        Dim DsMsg As String = String.Empty


        Try
            Using transacao As New TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ' The new record is always saved with both option flags set to True, whatever the
                ' in-progress record holds.
                Dim LmcBO As LmcBO = _passarParamentoLmcBO(LmcEmAndamentoBO)
                With LmcBO
                    .QtComprasNoKardex = KardexBP._comprasNoKardex(LmcBO.CdPessoaUsuaria, LmcBO.CdProduto, LmcBO.DtLmc)
                    .IcIgnorarEstoqueAcimaCapacidadeTanque = True
                    .IcPerguntarDiferencaAcimaPermitido = True
                    ._salvar()
                End With

                ' These stock steps match the end of GerarLmcParaTodosProdutos, but here they
                ' cover a single product's record.
                EstoqueLmcBP._incluirEstoqueLmc(LmcBO.CdPessoaUsuaria, LmcBO.DtLmc)

                If _calcularEstoqueSistemaTubulacao(LmcBO.CdPessoaUsuaria, False, Date.MinValue) = False Then
                    Return False
                End If

                If _validarEstoqueSisTubulacaoELmc(LmcBO.CdPessoaUsuaria, LmcBO.DtLmc, DsMsg) = False Then
                    Throw New Exception(DsMsg)
                End If
                ' The in-progress record is deleted last, after validation has passed, so a failed
                ' validation leaves it in place for another attempt.
                LmcEmAndamentoBO._excluir()
                transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Removes everything recorded for one day in one transaction: in-progress LMCs, loss and gain
    ''' kardex entries, LMC stock and the final LMC rows. Pipe-system stock is recalculated in
    ''' between.
    ''' </summary>
    Public Function ExcluirLmc(ByVal CdPessoaUsuaria As Integer, ByVal DtLmc As Date, ByRef DsResultado As String) As Boolean
        Dim ListaProdutos As New List(Of ProdutoBO)
        Dim LmcBO As New LmcBO(BDados)
        Dim LmcEmAndamentoBO As New LmcEmAndamentoBO(BDados)
        Try
            Using transacao As New TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ' Inside the scope, the underscore-prefixed members are used on the connection
                ' opened above. The public members in this file open and close BDados themselves.
                ListaProdutos = ProdutoBP._consultar(CdPessoaUsuaria, 0, 0, "", "", 0, 1, -1, "", "")
                For Each ProdutoBOForEach As ProdutoBO In ListaProdutos
                    With LmcEmAndamentoBO
                        ' The object is reused across products, so Limpar clears values left from
                        ' the previous product before the next lookup.
                        .Limpar()
                        .CdPessoaUsuaria = ProdutoBOForEach.CdPessoaUsuaria
                        .CdProduto = ProdutoBOForEach.CdProduto
                        .DtLmc = DtLmc
                        ._consultar()
                        ._excluir()
                    End With
                Next

                ' Returning False inside the scope skips Complete, so the in-progress deletions
                ' made above are rolled back.
                If KardexBP._excluirPerdasESobrasDoKardex(CdPessoaUsuaria, DtLmc) = False Then
                    Return False
                End If

                If EstoqueLmcBP._excluirEstoqueLmc(CdPessoaUsuaria, DtLmc) = False Then
                    Return False
                End If

                If _calcularEstoqueSistemaTubulacao(CdPessoaUsuaria, False, Date.MinValue) = False Then
                    Return False
                End If

                ' The product list is fetched again before the final LMC rows are deleted, once
                ' the kardex and stock steps above have run.
                ListaProdutos = ProdutoBP._consultar(CdPessoaUsuaria, 0, 0, "", "", 0, 1, -1, "", "")
                For Each ProdutoBOForEach As ProdutoBO In ListaProdutos
                    With LmcBO
                        .Limpar()
                        .CdPessoaUsuaria = ProdutoBOForEach.CdPessoaUsuaria
                        .CdProduto = ProdutoBOForEach.CdProduto
                        .DtLmc = DtLmc
                        ._consultar()
                        ._excluir()
                    End With
                Next

                transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        Return True
    End Function


    ''' <summary>
    ''' Public wrapper that opens the connection for the private helper. Its text is the tank list
    ''' shown in the capacity error message.
    ''' </summary>
    Public Function TanquesLigadosAoSistemaDeTubulacao(ByVal CdPessoaUsuaria As Integer, ByVal CdSisTubulacao As Integer) As String
        Try
            BDados.AbrirConexao()
            Return _tanquesLigadosAoSistemaDeTubulacao(CdPessoaUsuaria, CdSisTubulacao)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
End Class
