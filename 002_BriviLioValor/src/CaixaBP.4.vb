' Implements the cash-register ("Caixa") service operations: reading one register row from the
' database into a CaixaBO, and gating creation, saving, deletion and opening of registers behind
' _acessoPermitido. The public methods share the BDados connection and follow one pattern: open
' the connection, check permission, close it, then reopen it inside a TransactionScope so that the
' per-object calls (_salvar, _excluir, _incluir) run in a single new transaction. The Finally
' blocks close BDados on every exit path. AbrirCaixa also registers an RFID card with the pump
' automation before inserting the register, when the context requires it.
Imports System.Data.Common
Imports System.Transactions

Partial Public Class CaixaBP

    ''' <summary>
    ''' Looks up one register by its four key parts and maps the first row returned by the data
    ''' layer into a new CaixaBO. It returns Nothing when the reader has no row. It neither opens
    ''' nor closes the BDados connection, so the caller must have it open before calling.
    ''' </summary>
    Friend Function _obter(ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtAbertura As Date, ByRef NoSequencial As Byte) As CaixaBO

        ' The guard fires only when all four keys hold their type defaults (0 for the numbers,
        ' Date.MinValue for the date). With CdFuncionario = 5 and the other three at their
        ' defaults, the query still runs.
        If CdFuncionario = Nothing And CdPessoaUsuaria = Nothing And DtAbertura = Nothing And NoSequencial = Nothing Then
            Throw New Exception("Erro na consulta da Caixa, não foi informado o código para pesquisa")
        End If

        ' A new DAL instance comes from the factory on each call; nothing is cached between
        ' lookups.
        Dim CaixaDAL = FabricaDeDados.FabricarCaixaDAL()
        Dim CaixaDR As DbDataReader = Nothing
        Dim CaixaBO As CaixaBO = Nothing

        ' The permission check sits inside the Try so that its exception also passes through the
        ' Finally that closes the reader.
        Try
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Keys are passed through unchanged; filtering happens in the DAL query.
            CaixaDR = CaixaDAL._obter(BDados, CdFuncionario, CdPessoaUsuaria, DtAbertura, NoSequencial)

            ' Only the first row is read. Any further rows the query returns are ignored.
            If CaixaDR.Read Then
                ' The BO receives the same BDados, so later calls on it (such as _salvar or
                ' _alterar) reuse this connection object.
                Dim Caixa As New CaixaBO(BDados)
                With Caixa

                    ' Each column below follows the same pattern. DBNull maps to a type default: 0
                    ' for codes, flags and sequence numbers, Nothing for dates and Ic_ indicators,
                    ' String.Empty for text, and Decimal.Zero for money values. A maintainer
                    ' adding a column should keep this mapping so the BO never holds DBNull.
                    If IsDBNull(CaixaDR("Cd_Caixa")) = False Then
                        .CdCaixa = CaixaDR("Cd_Caixa")
                    Else
                        .CdCaixa = 0
                    End If

                    If IsDBNull(CaixaDR("Cd_Funcionario")) = False Then
                        .CdFuncionario = CaixaDR("Cd_Funcionario")
                    Else
                        .CdFuncionario = 0
                    End If


                    If IsDBNull(CaixaDR("Cd_FuncionarioControladorEstoquePv")) = False Then
                        .CdFuncionarioControladorEstoquePv = CaixaDR("Cd_FuncionarioControladorEstoquePv")
                    Else
                        .CdFuncionarioControladorEstoquePv = 0
                    End If


                    If IsDBNull(CaixaDR("Cd_FuncionarioEstoquePvAnterior")) = False Then
                        .CdFuncionarioEstoquePvAnterior = CaixaDR("Cd_FuncionarioEstoquePvAnterior")
                    Else
                        .CdFuncionarioEstoquePvAnterior = 0
                    End If


                    If IsDBNull(CaixaDR("Cd_PessoaUsuaria")) = False Then
                        .CdPessoaUsuaria = CaixaDR("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If


                    If IsDBNull(CaixaDR("Cd_Situacao")) = False Then
                        .CdSituacao = CaixaDR("Cd_Situacao")
                    Else
                        .CdSituacao = 0
                    End If


                    If IsDBNull(CaixaDR("Cd_TipoCaixa")) = False Then
                        .CdTipoCaixa = CaixaDR("Cd_TipoCaixa")
                    Else
                        .CdTipoCaixa = 0
                    End If


                    ' A DBNull date becomes Nothing, which for a VB Date is #1/1/0001#, not a
                    ' null. Code checking "no opening date" must compare against that value.
                    If IsDBNull(CaixaDR("Dt_Abertura")) = False Then
                        .DtAbertura = CaixaDR("Dt_Abertura")
                    Else
                        .DtAbertura = Nothing
                    End If


                    If IsDBNull(CaixaDR("Dt_AberturaControladorEstoquePv")) = False Then
                        .DtAberturaControladorEstoquePv = CaixaDR("Dt_AberturaControladorEstoquePv")
                    Else
                        .DtAberturaControladorEstoquePv = Nothing
                    End If


                    If IsDBNull(CaixaDR("Dt_AberturaEstoquePvAnterior")) = False Then
                        .DtAberturaEstoquePvAnterior = CaixaDR("Dt_AberturaEstoquePvAnterior")
                    Else
                        .DtAberturaEstoquePvAnterior = Nothing
                    End If


                    If IsDBNull(CaixaDR("Dt_Fechamento")) = False Then
                        .DtFechamento = CaixaDR("Dt_Fechamento")
                    Else
                        .DtFechamento = Nothing
                    End If


                    If IsDBNull(CaixaDR("Dt_LancamentoCaixaGeral")) = False Then
                        .DtLancamentoCaixaGeral = CaixaDR("Dt_LancamentoCaixaGeral")
                    Else
                        .DtLancamentoCaixaGeral = Nothing
                    End If


                    ' Flag columns default to 0 rather than Nothing when null, so readers see them
                    ' as "off".
                    If IsDBNull(CaixaDR("Fl_Conferido")) = False Then
                        .FlConferido = CaixaDR("Fl_Conferido")
                    Else
                        .FlConferido = 0
                    End If


                    If IsDBNull(CaixaDR("Fl_Recebimentos")) = False Then
                        .FlRecebimentos = CaixaDR("Fl_Recebimentos")
                    Else
                        .FlRecebimentos = 0
                    End If


                    If IsDBNull(CaixaDR("Fl_TotCombustiveisVendidos")) = False Then
                        .FlTotCombustiveisVendidos = CaixaDR("Fl_TotCombustiveisVendidos")
                    Else
                        .FlTotCombustiveisVendidos = 0
                    End If


                    If IsDBNull(CaixaDR("Fl_TotContasRec")) = False Then
                        .FlTotContasRec = CaixaDR("Fl_TotContasRec")
                    Else
                        .FlTotContasRec = 0
                    End If


                    If IsDBNull(CaixaDR("Fl_TotProdutosVend")) = False Then
                        .FlTotProdutosVend = CaixaDR("Fl_TotProdutosVend")
                    Else
                        .FlTotProdutosVend = 0
                    End If


                    If IsDBNull(CaixaDR("Fl_TotServicos")) = False Then
                        .FlTotServicos = CaixaDR("Fl_TotServicos")
                    Else
                        .FlTotServicos = 0
                    End If


                    If IsDBNull(CaixaDR("Fl_VendaCredito")) = False Then
                        .FlVendaCredito = CaixaDR("Fl_VendaCredito")
                    Else
                        .FlVendaCredito = 0
                    End If


                    ' Times are stored as text on the BO, so a null time becomes an empty string,
                    ' not a zero time.
                    If IsDBNull(CaixaDR("Hr_Abertura")) = False Then
                        .HrAbertura = CaixaDR("Hr_Abertura")
                    Else
                        .HrAbertura = String.Empty
                    End If


                    If IsDBNull(CaixaDR("Hr_Fechamento")) = False Then
                        .HrFechamento = CaixaDR("Hr_Fechamento")
                    Else
                        .HrFechamento = String.Empty
                    End If


                    ' Nothing assigned to the property gives that property type's default value,
                    ' whatever type the BO declares.
                    If IsDBNull(CaixaDR("Ic_Sincronizado")) = False Then
                        .IcSincronizado = CaixaDR("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If


                    If IsDBNull(CaixaDR("No_ModoCalculoDinheiroNoCaixaVendasRecebimentos")) = False Then
                        .NoModoCalculoDinheiroNoCaixaVendasRecebimentos = CaixaDR("No_ModoCalculoDinheiroNoCaixaVendasRecebimentos")
                    Else
                        .NoModoCalculoDinheiroNoCaixaVendasRecebimentos = 0
                    End If


                    If IsDBNull(CaixaDR("No_ModoControleEstoqueProdutos")) = False Then
                        .NoModoControleEstoqueProdutos = CaixaDR("No_ModoControleEstoqueProdutos")
                    Else
                        .NoModoControleEstoqueProdutos = 0
                    End If


                    If IsDBNull(CaixaDR("No_Sequencial")) = False Then
                        .NoSequencial = CaixaDR("No_Sequencial")
                    Else
                        .NoSequencial = 0
                    End If


                    If IsDBNull(CaixaDR("No_SequencialControladorEstoquePv")) = False Then
                        .NoSequencialControladorEstoquePv = CaixaDR("No_SequencialControladorEstoquePv")
                    Else
                        .NoSequencialControladorEstoquePv = 0
                    End If


                    If IsDBNull(CaixaDR("No_SequencialEstoquePvAnterior")) = False Then
                        .NoSequencialEstoquePvAnterior = CaixaDR("No_SequencialEstoquePvAnterior")
                    Else
                        .NoSequencialEstoquePvAnterior = 0
                    End If


                    ' Monetary columns fall back to Decimal.Zero, so sums computed over these
                    ' fields treat a missing value as no amount.
                    If IsDBNull(CaixaDR("Vl_AbastecimentosPendentes")) = False Then
                        .VlAbastecimentosPendentes = CaixaDR("Vl_AbastecimentosPendentes")
                    Else
                        .VlAbastecimentosPendentes = Decimal.Zero
                    End If


                    If IsDBNull(CaixaDR("Vl_Comissao")) = False Then
                        .VlComissao = CaixaDR("Vl_Comissao")
                    Else
                        .VlComissao = Decimal.Zero
                    End If


                    If IsDBNull(CaixaDR("Vl_CredOutroCaixa")) = False Then
                        .VlCredOutroCaixa = CaixaDR("Vl_CredOutroCaixa")
                    Else
                        .VlCredOutroCaixa = Decimal.Zero
                    End If


                    If IsDBNull(CaixaDR("Vl_DebOutroCaixa")) = False Then
                        .VlDebOutroCaixa = CaixaDR("Vl_DebOutroCaixa")
                    Else
                        .VlDebOutroCaixa = Decimal.Zero
                    End If


                    If IsDBNull(CaixaDR("Vl_DescontoCF")) = False Then
                        .VlDescontoCF = CaixaDR("Vl_DescontoCF")
                    Else
                        .VlDescontoCF = Decimal.Zero
                    End If


                    If IsDBNull(CaixaDR("Vl_Diferenca")) = False Then
                        .VlDiferenca = CaixaDR("Vl_Diferenca")
                    Else
                        .VlDiferenca = Decimal.Zero
                    End If


                    If IsDBNull(CaixaDR("Vl_FaltaSangria")) = False Then
                        .VlFaltaSangria = CaixaDR("Vl_FaltaSangria")
                    Else
                        .VlFaltaSangria = Decimal.Zero
                    End If


                    If IsDBNull(CaixaDR("Vl_OutrosCreditos")) = False Then
                        .VlOutrosCreditos = CaixaDR("Vl_OutrosCreditos")
                    Else
                        .VlOutrosCreditos = Decimal.Zero
                    End If


                    If IsDBNull(CaixaDR("Vl_OutrosDebitos")) = False Then
                        .VlOutrosDebitos = CaixaDR("Vl_OutrosDebitos")
                    Else
                        .VlOutrosDebitos = Decimal.Zero
                    End If


                    If IsDBNull(CaixaDR("Vl_Recebimentos")) = False Then
                        .VlRecebimentos = CaixaDR("Vl_Recebimentos")
                    Else
                        .VlRecebimentos = Decimal.Zero
                    End If


                    If IsDBNull(CaixaDR("Vl_Resultado")) = False Then
                        .VlResultado = CaixaDR("Vl_Resultado")
                    Else
                        .VlResultado = Decimal.Zero
                    End If


                    If IsDBNull(CaixaDR("Vl_SobraSangria")) = False Then
                        .VlSobraSangria = CaixaDR("Vl_SobraSangria")
                    Else
                        .VlSobraSangria = Decimal.Zero
                    End If


                    If IsDBNull(CaixaDR("Vl_Suprimento")) = False Then
                        .VlSuprimento = CaixaDR("Vl_Suprimento")
                    Else
                        .VlSuprimento = Decimal.Zero
                    End If


                    If IsDBNull(CaixaDR("Vl_TotCombustiveisVend")) = False Then
                        .VlTotCombustiveisVend = CaixaDR("Vl_TotCombustiveisVend")
                    Else
                        .VlTotCombustiveisVend = Decimal.Zero
                    End If


                    If IsDBNull(CaixaDR("Vl_TotContasRec")) = False Then
                        .VlTotContasRec = CaixaDR("Vl_TotContasRec")
                    Else
                        .VlTotContasRec = Decimal.Zero
                    End If


                    If IsDBNull(CaixaDR("Vl_TotCreditos")) = False Then
                        .VlTotCreditos = CaixaDR("Vl_TotCreditos")
                    Else
                        .VlTotCreditos = Decimal.Zero
                    End If


                    If IsDBNull(CaixaDR("Vl_TotDebitos")) = False Then
                        .VlTotDebitos = CaixaDR("Vl_TotDebitos")
                    Else
                        .VlTotDebitos = Decimal.Zero
                    End If


                    If IsDBNull(CaixaDR("Vl_TotProdutosVend")) = False Then
                        .VlTotProdutosVend = CaixaDR("Vl_TotProdutosVend")
                    Else
                        .VlTotProdutosVend = Decimal.Zero
                    End If


                    If IsDBNull(CaixaDR("Vl_TotServicos")) = False Then
                        .VlTotServicos = CaixaDR("Vl_TotServicos")
                    Else
                        .VlTotServicos = Decimal.Zero
                    End If


                    If IsDBNull(CaixaDR("Vl_Vales")) = False Then
                        .VlVales = CaixaDR("Vl_Vales")
                    Else
                        .VlVales = Decimal.Zero
                    End If


                    If IsDBNull(CaixaDR("Vl_VendaCredito")) = False Then
                        .VlVendaCredito = CaixaDR("Vl_VendaCredito")
                    Else
                        .VlVendaCredito = Decimal.Zero
                    End If


                    If IsDBNull(CaixaDR("Vl_AjusteSangria")) = False Then
                        .VlAjusteSangria = CaixaDR("Vl_AjusteSangria")
                    Else
                        .VlAjusteSangria = Decimal.Zero
                    End If


                    ' The Nm_, Ds_ and Nm_TipoCaixa columns are descriptive texts that the query
                    ' returns alongside the register's own columns.
                    If IsDBNull(CaixaDR("Nm_Funcionario")) = False Then
                        .NmFuncionario = CaixaDR("Nm_Funcionario")
                    Else
                        .NmFuncionario = String.Empty
                    End If


                    If IsDBNull(CaixaDR("Ds_Situacao")) = False Then
                        .DsSituacao = CaixaDR("Ds_Situacao")
                    Else
                        .DsSituacao = String.Empty
                    End If


                    If IsDBNull(CaixaDR("Nm_TipoCaixa")) = False Then
                        .NmTipoCaixa = CaixaDR("Nm_TipoCaixa")
                    Else
                        .NmTipoCaixa = String.Empty
                    End If


                    If IsDBNull(CaixaDR("Ic_UniaoDeCaixa")) = False Then
                        .IcUniaoDeCaixa = CaixaDR("Ic_UniaoDeCaixa")
                    Else
                        .IcUniaoDeCaixa = Nothing
                    End If


                    If IsDBNull(CaixaDR("Ds_Caixa")) = False Then
                        .DsCaixa = CaixaDR("Ds_Caixa")
                    Else
                        .DsCaixa = String.Empty
                    End If


                    If IsDBNull(CaixaDR("Vl_TotalEntrega")) = False Then
                        .VlTotalEntrega = CaixaDR("Vl_TotalEntrega")
                    Else
                        .VlTotalEntrega = Decimal.Zero
                    End If


                    If IsDBNull(CaixaDR("Cd_FolhaDePagamento")) = False Then
                        .CdFolhaDePagamento = CaixaDR("Cd_FolhaDePagamento")
                    Else
                        .CdFolhaDePagamento = 0
                    End If


                    ' No_CheckSum is copied exactly as read; it is neither recomputed nor checked
                    ' here.
                    If IsDBNull(CaixaDR("No_CheckSum")) = False Then
                        .NoCheckSum = CaixaDR("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' The result is assigned only after every column has been mapped, so an exception
                ' in the middle of mapping leaves the return value Nothing.
                CaixaBO = Caixa
            End If


        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed whether the lookup succeeded or threw. The test guards the case
            ' where the DAL call itself failed and CaixaDR was never assigned.
            If CaixaDR IsNot Nothing Then
                CaixaDR.Close()
            End If
        End Try


        ' Reached only when no exception occurred; the value is the mapped BO, or Nothing if no
        ' row matched.
        Return CaixaBO

    End Function

    ''' <summary>
    ''' Saves a batch in one new transaction. Items whose FoiAtualizado is false are skipped. If any
    ''' _salvar throws, Complete is not reached and disposing the scope rolls back every item saved
    ''' earlier in the loop.
    ''' </summary>
    Public Sub Salvar(ByRef CaixaBO As List(Of CaixaBO))
        Try
            BDados.AbrirConexao()
            If (Not _acessoPermitido("Alterar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The connection used for the permission check is closed before the scope starts.
            ' Reopening it inside the scope lets a provider that supports it enlist the connection
            ' in the new transaction.
            BDados.FecharConexao()

            ' RequiresNew starts a transaction independent of any ambient one, so a caller's own
            ' transaction does not include these writes.
            Using TransacaoEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each Caixa In CaixaBO
                    ' Unchanged items are not written at all. An empty list, or one with nothing
                    ' changed, commits an empty transaction.
                    If Caixa.FoiAtualizado Then
                        ' Each BO is rebound to this service's BDados before saving, so its writes
                        ' go through the connection enlisted in the scope.
                        Caixa.DefinirBDados(BDados)
                        Caixa._salvar()
                    End If
                Next
                ' Complete must be the last step inside the Using. Without it, disposal rolls the
                ' transaction back.
                TransacaoEscopo.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection on every exit path: after the commit, after a rollback, or
            ' after a failed permission check.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' The single-object version of Salvar. It has the same permission, reconnect and transaction
    ''' sequence, but no FoiAtualizado test, so the object is always passed to _salvar.
    ''' </summary>
    Public Sub Salvar(ByRef CaixaBO As CaixaBO)
        Try
            BDados.AbrirConexao()
            If (Not _acessoPermitido("Alterar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()

            ' The connection is reopened inside the new scope so _salvar runs within this
            ' transaction; a throw before Complete rolls it back.
            Using TransacaoEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                CaixaBO.DefinirBDados(BDados)
                CaixaBO._salvar()
                TransacaoEscopo.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns a blank CaixaBO bound to BDados after checking "Incluir" permission. The connection
    ''' is opened only for that check and is closed by Finally before the caller uses the object.
    ''' </summary>
    Public Function Novo() As CaixaBO

        Try
            BDados.AbrirConexao()
            If (Not _acessoPermitido("Incluir")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' The Return inside Try still runs the Finally, so the connection is closed once this
            ' value is produced.
            Return New CaixaBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts through the BO's own _incluir and returns that method's Integer result. There is no
    ''' TransactionScope here, so the insert runs under whatever transaction context the caller has.
    ''' </summary>
    Public Function Incluir(ByRef Caixa As CaixaBO) As Integer

        Try
            BDados.AbrirConexao()
            If (Not _acessoPermitido("Incluir")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            Caixa.DefinirBDados(BDados)
            ' The connection stays open for _incluir and is closed by the Finally after the value
            ' is returned.
            Return Caixa._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates a register through _alterar on the open connection, with no TransactionScope of its
    ''' own.
    ''' </summary>
    Public Sub Alterar(ByRef Caixa As CaixaBO)
        Try
            BDados.AbrirConexao()
            If (Not _acessoPermitido("Alterar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' Rebinding to this service's BDados keeps the update on the connection this method
            ' opened and closes.
            Caixa.DefinirBDados(BDados)
            Caixa._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every register in the list within one new transaction, so a failure on any item
    ''' undoes the deletions already made in the loop.
    ''' </summary>
    Public Sub Excluir(ByRef CaixaBO As List(Of CaixaBO), Optional IcSincronizando As Boolean = False)


        Try
            BDados.AbrirConexao()
            If (Not _acessoPermitido("Excluir")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            ' The connection is closed just before this line and reopened inside the scope, as in
            ' Salvar, so deletions run inside the new transaction.
            Using TransacaoEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Unlike the batch Salvar, there is no change test: every item in the list is
                ' deleted.
                For Each Caixa In CaixaBO
                    Caixa.DefinirBDados(BDados)
                    Caixa._excluir()
                Next
                TransacaoEscopo.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object delete using the same sequence as the list version: permission check, close,
    ''' reopen inside a RequiresNew scope, then _excluir and Complete.
    ''' </summary>
    Public Sub Excluir(ByRef CaixaBO As CaixaBO, Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If (Not _acessoPermitido("Excluir")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            ' If _excluir throws, Complete is skipped and the delete is rolled back when the scope
            ' is disposed.
            Using TransacaoEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                CaixaBO.DefinirBDados(BDados)
                CaixaBO._excluir()
                TransacaoEscopo.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Each of these helpers builds a fresh service object that shares this instance's BDados and
    ''' usuarioVO, so work done through it uses the same connection and user context.
    ''' </summary>
    Private Function _RecebimentoBP() As RecebimentoBP
        Return New RecebimentoBP(BDados, usuarioVO)
    End Function
    Private Function _LanCaixaGeralBP() As LanCaixaGeralBP
        Return New LanCaixaGeralBP(BDados, usuarioVO)
    End Function
    Private Function _CartaoRfIdBP() As CartaoRfIdBP
        Return New CartaoRfIdBP(BDados, usuarioVO)
    End Function
    Private Function _AbastecimentoBP() As AbastecimentoBP
        Return New AbastecimentoBP(BDados, usuarioVO)
    End Function
    Private Function _NotaSaidaBP() As NotaSaidaBP
        Return New NotaSaidaBP(BDados, usuarioVO)
    End Function
    Private Function _ResgateFidelidadeAdministradoraBP() As ResgateFidelidadeAdministradoraBP
        Return New ResgateFidelidadeAdministradoraBP(BDados, usuarioVO)
    End Function
    Private Function _TransacaoTEFBP() As TransacaoTEFBP
        Return New TransacaoTEFBP(BDados, usuarioVO)
    End Function
    Private Function _ParametroRecebimentoTEFBP() As ParametroRecebimentoTEFBP
        Return New ParametroRecebimentoTEFBP(BDados, usuarioVO)
    End Function
    Private Function _TipoRecebimentoBP() As TipoRecebimentoBP
        Return New TipoRecebimentoBP(BDados, usuarioVO)
    End Function
    Private Function _LogSitefPosBP() As LogSitefPosBP
        Return New LogSitefPosBP(BDados, usuarioVO)
    End Function
    Private Function _empresaUsuariaBP() As EmpresaUsuariaBP
        Return New EmpresaUsuariaBP(BDados, usuarioVO)
    End Function

    ''' <summary>
    ''' These helpers follow the same pattern: a new instance on every call, with nothing cached.
    ''' </summary>
    Private Function _fechamentoDiarioBP() As FechamentoDiarioBP
        Return New FechamentoDiarioBP(BDados, usuarioVO)
    End Function
    Private Function _parametroEmpresaUsuariaBP() As ParametroEmpresaUsuariaBP
        Return New ParametroEmpresaUsuariaBP(BDados, usuarioVO)
    End Function

    ''' <summary>
    ''' Returns True for the five operation names listed in the Select and throws for any other
    ''' name. Callers' "If Not ... Throw" branches therefore act only as a second guard, and a
    ''' misspelled name fails with the generic error instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(dsMetodo As String) As Boolean

        _acessoPermitido = False
        ' The user is resolved from the context on every check, which also requires BDados to be
        ' usable at this point.
        Dim UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
        ' The match is on exact, case-sensitive text, so callers must pass the names exactly as
        ' written here, including "Impremir".
        Select Case dsMetodo
            Case "Consultar"
                _acessoPermitido = True

            Case "Incluir"
                _acessoPermitido = True
            Case "Alterar"
                _acessoPermitido = True
            Case "Excluir"
                _acessoPermitido = True
            Case "Impremir"
                _acessoPermitido = True
            ' Any name not listed reaches this branch and raises ErroGenericoException with the
            ' requested name in the message.
            Case Else
                'Todo novo método deve ter seu acesso bloqueado por padrão, para ser liberado depois de validar as permissões
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select

    End Function

    ''' <summary>
    ''' Opens a register: when the interface mode requires it, registers the operator's RFID card
    ''' with the pump automation, then inserts the register. Both steps run in one new transaction.
    ''' No _acessoPermitido check is made here.
    ''' </summary>
    Public Function AbrirCaixa(CaixaBO As CaixaBO) As Integer
        Try
            ' The card registration and the insert share this scope, so a failure in _incluir also
            ' rolls back any database work done by the card step.
            Using TransacaoEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ' Only interface mode 1 involves pump automation. In every other mode the code
                ' goes straight to the insert.
                If Contexto.NoInterface = 1 Then
                    If Contexto.AutomacaoBombaBO IsNot Nothing Then
                        ' Card registration applies only to the CBC06Identifid automation model,
                        ' and only when the company has responsibility control by nozzle
                        ' unblocking.
                        If Contexto.AutomacaoBombaBO.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.CBC06Identifid Then
                            If Contexto.EmpresaUsuariaBO._existeControleResponsabilidadePorDesbloqueioDeBico Then
                                ' The result of inserting the card for this user and employee is
                                ' passed directly into the message-inclusion call, so the message
                                ' depends on that insertion's outcome.
                                _incluirensagemModuloSistema(_inserirCartaoRfIdNaAutomacao(CaixaBO.CdPessoaUsuaria, CaixaBO.CdFuncionario))
                            End If
                        End If
                    Else
                        ' In interface mode 1 a missing automation configuration is fatal. The
                        ' exception prevents the register from being inserted and rolls back the
                        ' scope.
                        Throw New Exception("Foi configurado uma interface de 'POSTO' para a CdPessoaUsuaria de código : " & CaixaBO.CdPessoaUsuaria.ToString & " é não foi possivel encontrar automação cadastrada com o código : " & Contexto.cdAutomacaoBomba.ToString)
                    End If
                End If

                ' Insertion happens only after the automation checks, so a register is never
                ' created when those checks throw.
                Call CaixaBO._incluir()
                TransacaoEscopo.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' The connection was opened inside the scope and is closed here on both success and
            ' failure.
            BDados.FecharConexao()
        End Try

        ' Returns CdCaixa as it stands after _incluir. If _incluir does not set it, the value the
        ' caller supplied in CaixaBO is returned.
        Return CaixaBO.CdCaixa

    End Function

End Class
