' Provides cash register ("caixa") operations: reading registers in a date range, sangria totals,
' sale and receipt types, recalculating totals, and changing a register's situation. Each public
' method opens the shared BDados connection, calls a DAL from FabricaDeDados or an underscore
' helper of the class, maps reader rows into a string, VO or list, and closes the connection in
' Finally. AlterarCaixa first runs validations on one connection and closes it. It then reopens
' the connection inside a RequiresNew TransactionScope, where it runs correction routines, saves
' the register and adds or removes general cash, card sale and account entries. Any exception
' before ts.Complete leaves the scope uncompleted, so its work is rolled back.
Imports System.Transactions
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.CTC_Constantes
Imports BriviLio.Valor.Comum.VO
Imports BriviLio.Valor.Controlador
Imports Newtonsoft.Json
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.ServiceModel

Partial Public Class CaixaBP

    ''' <summary>
    ''' Builds one string from every row that _vericarSeExisteCaixaAberto returns for the range,
    ''' appending a labelled fragment for each non-null column and skipping null ones. Rows are
    ''' joined only by their leading "   ;Caixa :" fragment. No rows gives String.Empty, so callers
    ''' can test for emptiness. Example: a row with Cd_Caixa 7 and all other columns null yields "
    ''' ;Caixa :7".
    ''' </summary>
    Public Function VericarSeExisteCaixaAberto(DtInicial As DateTime, DtFinal As DateTime) As String
        Dim CaixaDAL = FabricaDeDados.FabricarCaixaDAL()
        Dim Reader As SqlDataReader = Nothing
        Dim sdCaixa As String = String.Empty

        Try

            ' The connection must be open before the DAL call because the returned reader reads
            ' through it.
            Me.BDados.AbrirConexao()

            Reader = CaixaDAL._vericarSeExisteCaixaAberto(BDados, DtInicial, DtFinal)

            Do While Reader.Read
                If Reader("Cd_Caixa") IsNot DBNull.Value Then
                    sdCaixa &= "   ;Caixa :"
                    sdCaixa &= Reader("Cd_Caixa")
                End If
                If Reader("Dt_Abertura") IsNot DBNull.Value Then
                    sdCaixa &= " ;Data :"
                    ' The dd/MM/yyyy format keeps only the date part, so the time of opening never
                    ' appears in the text.
                    sdCaixa &= Format(Reader("Dt_Abertura"), "dd/MM/yyyy")

                End If
                If Reader("No_Sequencial") IsNot DBNull.Value Then
                    ' This label has no colon, so the number follows it directly, as in "
                    ' ;Sequencial2".
                    sdCaixa &= " ;Sequencial"
                    sdCaixa &= Reader("No_Sequencial")
                End If
                If Reader("Ds_Situacao") IsNot DBNull.Value Then
                    sdCaixa &= " ;"
                    sdCaixa &= Reader("Ds_Situacao")
                End If
                If Reader("Nm_Funcionario") IsNot DBNull.Value Then
                    sdCaixa &= " ;Funcionario :"
                    sdCaixa &= Reader("Nm_Funcionario")
                End If


            Loop


            Return sdCaixa


        Catch e As Exception

            Throw e

        Finally
            ' Runs on both the return and the exception path; the connection is closed before the
            ' reader, and the reader is closed only if the DAL call got as far as returning one.
            Call Me.BDados.FecharConexao()
            If Reader IsNot Nothing Then Reader.Close()
        End Try
    End Function


    ''' <summary>
    ''' Fills a single SangriaVO from the rows of _VerificarSangriaCaixa. Each row overwrites all
    ''' five values, so with several rows only the last one survives. With no rows the object comes
    ''' back with the values it was constructed with.
    ''' </summary>
    Public Function VerificarSangriaCaixa(CdPessoaUsuaria As Integer, CdCaixa As Integer) As SangriaVO
        Dim CaixaDAL = FabricaDeDados.FabricarCaixaDAL()
        Dim Reader As SqlDataReader = Nothing
        Dim oSangria As New SangriaVO

        Try

            Me.BDados.AbrirConexao()

            Reader = CaixaDAL._VerificarSangriaCaixa(BDados, CdPessoaUsuaria, CdCaixa)

            Do While Reader.Read

                With oSangria
                    ' Null columns become 0.0 so callers can add the five amounts without testing
                    ' for DBNull; non-null values are assigned from Object through implicit
                    ' conversion.
                    If Not Reader("Vl_Dinheiro") Is DBNull.Value Then
                        .VlDinheiro = Reader("Vl_Dinheiro")
                    Else
                        .VlDinheiro = 0.0
                    End If
                    If Not Reader("Vl_Outros") Is DBNull.Value Then
                        .VlOutros = Reader("Vl_Outros")
                    Else
                        .VlOutros = 0.0
                    End If
                    If Not Reader("Vl_SangriaDinheiro") Is DBNull.Value Then
                        .VlSangriaDinheiro = Reader("Vl_SangriaDinheiro")
                    Else
                        .VlSangriaDinheiro = 0.0
                    End If
                    If Not Reader("Vl_SangriaOutros") Is DBNull.Value Then
                        .VlSangriaOutros = Reader("Vl_SangriaOutros")
                    Else
                        .VlSangriaOutros = 0.0
                    End If

                    If Not Reader("Vl_TotalSangrado") Is DBNull.Value Then
                        .VlTotalSangrado = Reader("Vl_TotalSangrado")
                    Else
                        .VlTotalSangrado = 0.0
                    End If
                End With
            Loop

            Return oSangria
        Catch e As Exception

            Throw e

        Finally
            Call Me.BDados.FecharConexao()
            If Reader IsNot Nothing Then Reader.Close()
        End Try
    End Function

    ''' <summary>
    ''' Returns one TipoDeVendaCaixaVO per row, in reader order; an empty result gives an empty list
    ''' rather than Nothing. Because the Catch rethrows, the list is only returned when reading
    ''' finished without error.
    ''' </summary>
    Public Function ObterTiposDeVendaNoCaixa(CdPessoaUsuaria As Integer, DtInicial As DateTime, DtFinal As DateTime) As List(Of TipoDeVendaCaixaVO)

        Dim CaixaDAL = FabricaDeDados.FabricarCaixaDAL()
        Dim ReaderTiposDeVendaNoCaixa As DbDataReader = Nothing

        Dim lstTiposDeVendaCaixa As New List(Of TipoDeVendaCaixaVO)
        Try
            Call Me.BDados.AbrirConexao()
            ReaderTiposDeVendaNoCaixa = CaixaDAL._obterTiposDeVendaNoCaixa(Me.BDados, CdPessoaUsuaria, DtInicial, DtFinal)

            Do While ReaderTiposDeVendaNoCaixa.Read
                Dim CorrenteItem As New TipoDeVendaCaixaVO
                With CorrenteItem
                    ' A null code becomes 0 and a null description becomes String.Empty, so every
                    ' item has usable values.
                    If (ReaderTiposDeVendaNoCaixa.Item("Cd_TipoVenda") IsNot DBNull.Value) Then
                        .CdTipoVenda = CInt(ReaderTiposDeVendaNoCaixa.Item("Cd_TipoVenda"))
                    Else
                        .CdTipoVenda = 0
                    End If
                    If (ReaderTiposDeVendaNoCaixa.Item("Ds_TipoVenda") IsNot DBNull.Value) Then
                        .DsTipoVenda = ReaderTiposDeVendaNoCaixa.Item("Ds_TipoVenda")
                    Else
                        .DsTipoVenda = String.Empty
                    End If
                End With

                lstTiposDeVendaCaixa.Add(CorrenteItem)
            Loop
        Catch e As Exception
            Throw e
        Finally
            Call Me.BDados.FecharConexao()
            If ReaderTiposDeVendaNoCaixa IsNot Nothing Then ReaderTiposDeVendaNoCaixa.Close()
        End Try
        Return lstTiposDeVendaCaixa

    End Function
    ''' <summary>
    ''' Works like ObterTiposDeVendaNoCaixa, but also filters by CdTipoVenda. Null codes map to 0,
    ''' null names map to String.Empty, and no rows yields an empty list.
    ''' </summary>
    Public Function ObterTiposDeRecebimentoNoCaixa(CdPessoaUsuaria As Integer, CdTipoVenda As Integer, DtInicial As DateTime, DtFinal As DateTime) As List(Of TipoDeRecebimentoCaixaVO)

        Dim CaixaDAL = FabricaDeDados.FabricarCaixaDAL()
        Dim ReaderTiposDeRecebimentoNoCaixa As DbDataReader = Nothing

        Dim lstTiposDeRecebimentoCaixa As New List(Of TipoDeRecebimentoCaixaVO)
        Try
            Call Me.BDados.AbrirConexao()
            ReaderTiposDeRecebimentoNoCaixa = CaixaDAL._obterTiposDeRecebimentoNoCaixa(Me.BDados, CdPessoaUsuaria, CdTipoVenda, DtInicial, DtFinal)

            Do While ReaderTiposDeRecebimentoNoCaixa.Read
                Dim CorrenteItem As New TipoDeRecebimentoCaixaVO
                With CorrenteItem
                    If (ReaderTiposDeRecebimentoNoCaixa.Item("Cd_TipoRecebimento") IsNot DBNull.Value) Then
                        .CdTipoRecebimento = CInt(ReaderTiposDeRecebimentoNoCaixa.Item("Cd_TipoRecebimento"))
                    Else
                        .CdTipoRecebimento = 0
                    End If
                    If (ReaderTiposDeRecebimentoNoCaixa.Item("Nm_TipoRecebimento") IsNot DBNull.Value) Then
                        .NmTipoRecebimento = ReaderTiposDeRecebimentoNoCaixa.Item("Nm_TipoRecebimento")
                    Else
                        .NmTipoRecebimento = String.Empty
                    End If
                End With

                lstTiposDeRecebimentoCaixa.Add(CorrenteItem)
            Loop
        Catch e As Exception
            Throw e
        Finally
            Call Me.BDados.FecharConexao()
            If ReaderTiposDeRecebimentoNoCaixa IsNot Nothing Then ReaderTiposDeRecebimentoNoCaixa.Close()
        End Try
        Return lstTiposDeRecebimentoCaixa

    End Function


    ''' <summary>
    ''' Runs three DAL updates in a fixed order, then reads the result through
    ''' _obterTotalRecebidoPorCaixa on the same open connection. Because the read comes last, it
    ''' sees what the updates wrote. This method creates no transaction of its own.
    ''' </summary>
    Public Function ObterTotalRecebidoPorCaixa(CdPessoaUsuaria As Integer, CdCaixa As Integer) As TotalRecebidoPorCaixaVO
        Dim CaixaDAL = FabricaDeDados.FabricarCaixaDAL()
        Try
            Me.BDados.AbrirConexao()

            CaixaDAL._atualizarTotalRecebidoPorCaixa(Me.BDados, CdPessoaUsuaria, CdCaixa)
            CaixaDAL._atualizaSomaDebitosECreditos(Me.BDados, CdPessoaUsuaria, CdCaixa)
            CaixaDAL._calcularDiferenca(Me.BDados, CdPessoaUsuaria, CdCaixa)

            ' The Finally still runs after this Return, so the connection is closed once the value
            ' has been read.
            Return _obterTotalRecebidoPorCaixa(CdPessoaUsuaria, CdCaixa)
        Catch ex As Exception
            Throw ex
        Finally
            Call Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Wraps the helper with connection handling. As AlterarCaixa uses it, an empty string means
    ''' nothing blocks; any other text is the reason.
    ''' </summary>
    Public Function ImpedemFechamentoDoCaixaEInicioDeTurno(CdPessoaUsuaria As Integer, CdCaixa As Integer) As String
        Try
            Me.BDados.AbrirConexao()
            Return _impedemFechamentoDoCaixaEInicioDeTurno(CdPessoaUsuaria, CdCaixa)

        Catch ex As Exception
            Throw ex
        Finally
            Call Me.BDados.FecharConexao()
        End Try

    End Function
    Public Sub AlterarCaixa(CaixaBO As CaixaBO, IcVerificarGabAntesFecharCaixa As Boolean, IcRelatorioParcialF11 As Boolean, NmModuloSistema As String)
        Dim CaixaDAL = FabricaDeDados.FabricarCaixaDAL()
        ' This instance is replaced by the result of _obter below; only that loaded record serves
        ' as the stored state.
        Dim oCaixaBO_Anterior = New CaixaBO(BDados)
        Dim IcExcluirControleLancamentosCaixaGeral As Boolean
        Dim IcIncluirControleLancamentosCaixaGeral As Boolean
        Dim IcIncluirVendaCartao As Boolean
        Dim IcIncluirLancamentoContaGerencial As Boolean
        Dim IcExcluirVendaCartao As Boolean
        Dim IcExcluirLancamentoContaGerencial As Boolean
        Try
            Me.BDados.AbrirConexao()
            ' Loads the stored register by funcionario, usuaria, opening date and sequence. Its
            ' CdSituacao is the "before" value compared with CaixaBO.CdSituacao in every later
            ' branch.
            oCaixaBO_Anterior = _obter(CaixaBO.CdFuncionario, CaixaBO.CdPessoaUsuaria, CaixaBO.DtAbertura, CaixaBO.NoSequencial)

            ' Matches a target of 3, or a target of 4 when the stored value is 3. In that case,
            ' and only when NoModuloSistema is 1, any non-empty message from the sync check is
            ' raised.
            If CaixaBO.CdSituacao = 3 OrElse (CaixaBO.CdSituacao = 4 AndAlso oCaixaBO_Anterior.CdSituacao = 3) Then
                If Contexto.NoModuloSistema = 1 Then
                    Dim sdMsgSincronizacaoAtraso As String = Contexto.EmpresaUsuariaBO._validarSeTemMuitoTempoSemSincronizar(Contexto.IdClienteBD, 2)
                    If sdMsgSincronizacaoAtraso <> String.Empty Then
                        Throw New System.Exception(sdMsgSincronizacaoAtraso)
                    End If
                End If
            End If
            ' Only when moving from 2 or below to exactly 3, and only if the caller asked for it,
            ' do blocking reasons from _impedemFechamentoDoCaixaEInicioDeTurno stop the change.
            ' The reasons are prefixed with a fixed message.
            If (oCaixaBO_Anterior.CdSituacao <= 2 AndAlso CaixaBO.CdSituacao = 3) Then
                If IcVerificarGabAntesFecharCaixa Then
                    Dim sdImpedemFechamentoDoCAixaEInicioDeTurno As String = _impedemFechamentoDoCaixaEInicioDeTurno(CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                    If sdImpedemFechamentoDoCAixaEInicioDeTurno <> String.Empty Then
                        Throw New System.Exception("Erro que impede o fechamento do caixa: " + sdImpedemFechamentoDoCAixaEInicioDeTurno)
                    End If
                End If
            End If


            ' Matches entering 4 from any other value, or crossing from below 3 to 3 or above. The
            ' sync delay check then applies only when the module name is exactly
            ' "RetaguardaGerencial".
            If (oCaixaBO_Anterior.CdSituacao <> 4 AndAlso CaixaBO.CdSituacao = 4) OrElse (CaixaBO.CdSituacao >= 3 AndAlso oCaixaBO_Anterior.CdSituacao < 3) Then
                If NmModuloSistema = "RetaguardaGerencial" Then
                    Dim lgTempoDeSincronizar As Long = Contexto.EmpresaUsuariaBO._obterTempoEmMinutosDesdeAUltimaSincronizacao(Contexto.IdClienteBD)
                    ' Any value above 2 blocks the change; 2 or less passes.
                    If lgTempoDeSincronizar > 2 Then

                        ' Integer division splits the value into the two numbers in the message.
                        ' Example: 135 gives 2 and 135 - 120 = 15, shown as "02:15".
                        Dim lgMinutosErrQtdeDeMinutosComparadoSincronizar As Long = lgTempoDeSincronizar \ 60
                        Dim lgSegundosErrQtdeDeMinutosComparadoSincronizar As Long = lgTempoDeSincronizar - (60 * lgMinutosErrQtdeDeMinutosComparadoSincronizar)

                        Throw New System.Exception("Não foi permitido gerar os recebimentos " & _
                                                   "da diferença, o banco de dados está há " & _
                                                   Format(lgMinutosErrQtdeDeMinutosComparadoSincronizar, "00") & _
                                                   ":" & _
                                                   Format(lgSegundosErrQtdeDeMinutosComparadoSincronizar, "00") & _
                                                   " (hora:minuto) sem sincronizar")
                    End If
                End If
            End If
            ' Closes the validation connection so it is reopened at the next step inside the new
            ' transaction scope, where all later writes run.
            Me.BDados.FecharConexao()

            ' RequiresNew gives this work its own transaction, separate from any ambient one, with
            ' a 180-minute timeout. Leaving the Using block without Complete rolls back everything
            ' done inside it.
            Using ts As New TransactionScope(Transactions.TransactionScopeOption.RequiresNew, New TimeSpan(0, 180, 0))
                Call Me.BDados.AbrirConexao()


                Dim dcAbastacimentoPendeteNaoVinculado As Decimal = _obterAbatecimentoPendentePorCaixa(CaixaBO.CdPessoaUsuaria,
                                                                                                      CaixaBO.CdCaixa)
                ' The correction routines and note checks run only when the pending-and-unlinked
                ' supply total is exactly zero and this is not a partial (F11) report. Otherwise
                ' the whole block is skipped.
                If dcAbastacimentoPendeteNaoVinculado = Decimal.Zero AndAlso Not IcRelatorioParcialF11 Then
                    Dim intQuantidadeDeNotaDiferenteFinalizada As Integer = _verificarSeExisteNotaComAndamentoDiferenteDeConcluida(CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                    ' One or more notes whose No_AndamentoVenda is not 3, as the message states,
                    ' stops the change before any correction runs.
                    If intQuantidadeDeNotaDiferenteFinalizada > 0 Then
                        Throw New System.Exception("Existem " & _
                                                   intQuantidadeDeNotaDiferenteFinalizada.ToString & _
                                                   " notas A ENVIAR (No_AndamentoVenda diferente de 3)'")
                    End If

                    ' The corrections run in this fixed order inside the transaction. If any of
                    ' them throws, the changes made by earlier ones are rolled back too.
                    Me._corrigeDiversosErrosTransacaoTEF(CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                    Me._corrigeTransacaoTEFNegadaOuCanceladaComVinculoARecebimento(CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                    Me._corrigeTransacaoTEFPendenteVinculadaARecebimento(CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                    Me._corrigeErroAbastecimentoNaoRemanescenteBaixadoComoRemanescente(CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                    Me._corrigeValorRecebimentoDivergenteValorCartaFrete(CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                    Me._corrigeAbastecimentoBaixadoComoPendente(CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                    Me._corrigeFormaDeRecebimentoEletronico(CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                    Me._corrigeAbastecimentoVinculadoRecebimentoEmDinheiro(CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                    Me._excluirUltimoItemDuplicadoNoFechamentoDoCaixa(CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                    Me._vincularPreRecebimentoTefNaoUtilizado(CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                    Me._corrigeRecebimentoPosSitefNaoVinculadoANfce(CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                    Me._corrigeRecebimentoPosSitefDeAbastecimentoNaoVinculadoANfce(CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                    Me._corrigeRecebimentoPosSitefNaoRelacionadoAbastecimentoNaoVinculadoANfce(CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                    ' The SITEF receipt check is skipped when the target situation is 1; for any
                    ' other target, a count above zero blocks the change.
                    If (CaixaBO.CdSituacao <> 1) Then

                        Dim intQuantidadeDeTipoRecebimentoSitef As Integer = _verificarSeExisteTipoRecebimentoSITEF(CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                        If intQuantidadeDeTipoRecebimentoSitef > 0 Then
                            Throw New System.Exception("Existe recebimento no caixa : " & _
                                                       CaixaBO.CdCaixa.ToString & _
                                                       " como 'SITEF' codigo : " & _
                                                       intQuantidadeDeTipoRecebimentoSitef.ToString & _
                                                       " e não é permitido")
                        End If
                    End If

                End If

                ' Checked even when the block above was skipped. A nonzero total blocks unless
                ' this is a partial report. The "#00.00" tail forces two integer digits, so 5
                ' prints as "05.00"; separators follow the current culture.
                Dim dcValorTotalAbastecimentoPendete As Decimal = _consultarValorTotalDeAbastecimentoPendente(CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                If dcValorTotalAbastecimentoPendete <> Decimal.Zero AndAlso Not IcRelatorioParcialF11 Then
                    Throw New System.Exception(" 1-Existe um Valor Total : " & _
                                              Format(dcValorTotalAbastecimentoPendete, "###,###,#00.00") & _
                                               " de abastecimento pendente,que impede o fechamento do caixa")
                End If

                Dim oNotaSaidaRecebimentoVO As NotaSaidaRecebimentoVO = _verificaSeExistiRecebimentoDivergenteComNotaSaiadaNoCaixa(CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                ' Nothing from the helper means no note diverges from its receipts; a returned VO
                ' carries the three values shown in the message.
                If oNotaSaidaRecebimentoVO IsNot Nothing AndAlso Not IcRelatorioParcialF11 Then
                    Throw New System.Exception("A Nota : " & _
                                               oNotaSaidaRecebimentoVO.NoNota.ToString & _
                                               " esta com valor total de : " & _
                                               oNotaSaidaRecebimentoVO.VlTotalLiquidoDaNota.ToString & _
                                               " e valor total do recebimento é : " & _
                                               oNotaSaidaRecebimentoVO.VlTotalDoRecebimento.ToString & _
                                               " os mesmo estão diferentes.")
                End If

                ' Reloads the stored record by key inside the transaction. The include/exclude
                ' decisions below therefore use its state as read after the corrections.
                With oCaixaBO_Anterior
                    .CdPessoaUsuaria = CaixaBO.CdPessoaUsuaria
                    .CdFuncionario = CaixaBO.CdFuncionario
                    .DtAbertura = CaixaBO.DtAbertura
                    .NoSequencial = CaixaBO.NoSequencial
                    ._consultar()
                End With

                ' The flags are set only when a stored record was found (CdCaixa > 0); otherwise
                ' all six stay False. Entering 4 turns on the include flags. Any other change that
                ' ends away from 4, including leaving 4, turns on the exclude flags. Stored 4 with
                ' target 4 matches no branch and leaves every flag False.
                If oCaixaBO_Anterior.CdCaixa > 0 Then
                    If oCaixaBO_Anterior.CdSituacao <> 4 AndAlso CaixaBO.CdSituacao = 4 Then

                        IcExcluirControleLancamentosCaixaGeral = False
                        IcExcluirVendaCartao = False

                        IcIncluirControleLancamentosCaixaGeral = True

                        ' Card sales are included only when NoModoControleVendaCartao is 1.
                        ' Otherwise neither include nor exclude is flagged, so card sale records
                        ' are left untouched.
                        If Contexto.EmpresaUsuariaBO.NoModoControleVendaCartao = 1 Then
                            IcIncluirVendaCartao = True
                        End If
                        IcIncluirLancamentoContaGerencial = True
                        IcExcluirLancamentoContaGerencial = False

                    ElseIf oCaixaBO_Anterior.CdSituacao <> 4 AndAlso CaixaBO.CdSituacao <> 4 Then
                        IcExcluirControleLancamentosCaixaGeral = True
                        IcExcluirVendaCartao = True

                        IcIncluirControleLancamentosCaixaGeral = False
                        IcIncluirVendaCartao = False

                        IcIncluirLancamentoContaGerencial = False
                        IcExcluirLancamentoContaGerencial = True

                    ElseIf oCaixaBO_Anterior.CdSituacao = 4 AndAlso CaixaBO.CdSituacao <> 4 Then
                        IcExcluirControleLancamentosCaixaGeral = True
                        IcExcluirVendaCartao = True

                        IcIncluirControleLancamentosCaixaGeral = False
                        IcIncluirVendaCartao = False

                        IcIncluirLancamentoContaGerencial = False
                        IcExcluirLancamentoContaGerencial = True
                    End If
                End If

                '-----------------------------------------------------------------------
                'Gerando os recebimentos referente ao saldo em Lote caso houver.
                '-----------------------------------------------------------------------

                If CaixaBO.CdSituacao = 3 OrElse (CaixaBO.CdSituacao = 4 AndAlso oCaixaBO_Anterior.CdSituacao = 3) Then
                    ' When the stored value is below 3 and the target is 3, both this block and
                    ' the next match. _gerarRecebimentoDaDiferencaDeNfce is then called twice in
                    ' the same transaction.
                    _NotaSaidaBP()._corrigirUltimoItemComoDuplicacaoDoPenultimo(CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                    _gerarRecebimentoDaDiferencaDeNfce(CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa, CaixaBO.CdFuncionario)
                End If

                If (CaixaBO.CdSituacao >= 3 AndAlso oCaixaBO_Anterior.CdSituacao < 3) Then
                    _gerarRecebimentoDaDiferencaDeNfce(CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa, CaixaBO.CdFuncionario)
                End If

                '-----------------------------------------------------------------------

                CaixaBO._calcularCaixa()
                ' Closing time is stamped only when crossing from 2 or below to above 2. Both the
                ' reloaded record and CaixaBO get their own Now value.
                If (oCaixaBO_Anterior.CdSituacao <= 2 AndAlso CaixaBO.CdSituacao > 2) Then
                    oCaixaBO_Anterior.DtFechamento = Now
                    oCaixaBO_Anterior.HrFechamento = FormatDateTime(Now, DateFormat.LongTime)
                End If
                ' A target of 2 or below clears the closing date and time. A target above 2
                ' without that crossing keeps whatever closing values CaixaBO already carries.
                If CaixaBO.CdSituacao <= 2 Then
                    CaixaBO.DtFechamento = Nothing
                    CaixaBO.HrFechamento = String.Empty
                Else
                    If (oCaixaBO_Anterior.CdSituacao <= 2 AndAlso CaixaBO.CdSituacao > 2) Then
                        CaixaBO.DtFechamento = Now
                        CaixaBO.HrFechamento = FormatDateTime(Now, DateFormat.LongTime)
                    End If

                End If
                ' The checksum is read from the stored row before _alterar writes the new values.
                CaixaBO.NoCheckSum = _obterNoCheckSum(CaixaBO.CdFuncionario, CaixaBO.CdPessoaUsuaria, CaixaBO.DtAbertura, CaixaBO.NoSequencial)

                CaixaBO._alterar()

                ' The include branch needs the lote flag as well. When include is flagged but lote
                ' is off, control falls through to the Else branch, because include and exclude
                ' are never both True.
                If IcIncluirControleLancamentosCaixaGeral AndAlso CaixaBO.IcfechamentoDeCaixaEmLote Then

                    _lancarDinheiroCaixaGeral(CaixaBO.CdPessoaUsuaria, _
                                                         CaixaBO.CdCaixa, _
                                                         CaixaBO.CdFuncionario, _
                                                         CaixaBO.NmFuncionario, _
                                                         CaixaBO.DtAbertura, _
                                                         CaixaBO.DtLancamentoCaixaGeral, _
                                                         CaixaBO.NoModoCalculoDinheiroNoCaixaVendasRecebimentos)

                    _lancarSuprimentoCaixaGeral(CaixaBO.CdPessoaUsuaria, _
                                                           CaixaBO.CdCaixa, _
                                                           CaixaBO.CdFuncionario, _
                                                           CaixaBO.NmFuncionario, _
                                                           CaixaBO.DtAbertura, _
                                                           CaixaBO.DtLancamentoCaixaGeral)
                    _lancarCreditoContaBanco(CaixaBO.CdPessoaUsuaria, _
                                                        CaixaBO.CdCaixa)
                    ' Conciliation of the general cash runs only after the three postings above,
                    ' and only when CaixaBO asks for it.
                    If CaixaBO.IcConciliarCaixaGeral Then _conciliarCaixaGeral(CaixaBO)

                ElseIf IcExcluirControleLancamentosCaixaGeral Then

                    _excluirDinheiroCaixaGeral(CaixaBO.CdPessoaUsuaria, _
                                                         CaixaBO.CdCaixa)

                    _excluirSuprimentoCaixaGeral(CaixaBO.CdPessoaUsuaria, _
                                                           CaixaBO.CdCaixa)

                    _excluirCreditoContaBanco(CaixaBO.CdPessoaUsuaria, _
                                                        CaixaBO.CdCaixa)
                Else

                    ' Reached when no include/exclude applies. Only a target of 4 outside the
                    ' "PDV" module, with conciliation enabled, refreshes the general cash money
                    ' and supply amounts.
                    If (CaixaBO.CdSituacao = 4 AndAlso NmModuloSistema <> "PDV") Then
                        If (CaixaBO.IcConciliarCaixaGeral) Then
                            _atualizarValorDoDinheiroCaixaGeral(CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa, CaixaBO.NoModoCalculoDinheiroNoCaixaVendasRecebimentos)
                            _atualizarValorDoSuprimentoCaixaGeral(CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                        End If
                    End If

                End If


                If IcIncluirControleLancamentosCaixaGeral AndAlso CaixaBO.IcfechamentoDeCaixaEmLote Then


                    ' Verifies the postings just made. The message depends on the money
                    ' calculation mode: mode 2 compares sangrias, any other mode compares
                    ' receipts.
                    If _existeErroLancamentoCaixaGeral(CaixaBO.CdPessoaUsuaria, _
                                                       CaixaBO.CdCaixa, _
                                                       CaixaBO.NoModoCalculoDinheiroNoCaixaVendasRecebimentos) Then

                        If (CaixaBO.NoModoCalculoDinheiroNoCaixaVendasRecebimentos = 2) Then
                            Throw New System.Exception("A soma das sangrias em dinheiro não confere com o valor lançado no caixa geral.")
                        Else
                            Throw New System.Exception("A soma dos recebimentos em dinheiro não confere com o valor lançado no caixa geral.")
                        End If

                    End If

                End If
                ' _validacaoCaixa is always called, but its text is enforced only outside partial
                ' reports. In VB, a string compared with Nothing is treated as empty, so both
                ' Nothing and "" pass.
                Dim sdValidacaoCaixa As String = _validacaoCaixa(CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                If Not IcRelatorioParcialF11 Then
                    If sdValidacaoCaixa <> Nothing Then
                        Throw New System.Exception(sdValidacaoCaixa)
                    End If
                End If

                ' The totalisation consistency adjustment is skipped for partial reports.
                If Not IcRelatorioParcialF11 Then _
                    CaixaBO._verificarConsistenciaDeTotalizacaoEAjustaRecebimentoNaoVinculado(CaixaBO.CdPessoaUsuaria, _
                                                                                                 CaixaBO.CdCaixa, _
                                                                                                 CaixaBO.NoModoCalculoDinheiroNoCaixaVendasRecebimentos)

                ' At most one of the two card sale actions runs, because the include and exclude
                ' flags are never set True together.
                If IcIncluirVendaCartao Then
                    CaixaDAL._incluirVendaCartao(Me.BDados, _
                                                 CaixaBO.CdPessoaUsuaria, _
                                                 CaixaBO.CdCaixa)
                ElseIf IcExcluirVendaCartao Then
                    CaixaDAL._excluirVendaCartao(Me.BDados, _
                                                 CaixaBO.CdPessoaUsuaria, _
                                                 CaixaBO.CdCaixa)
                End If

                If IcIncluirLancamentoContaGerencial Then

                    ' Account entries are included only when the company controls assets and
                    ' liabilities in conta gerencial and the register opened on or after the
                    ' control start date. Exclusion has no such date condition.
                    If Contexto.EmpresaUsuariaBO.IcControlarAtivoPassivoEmContaGerencial AndAlso
                       CaixaBO.DtAbertura >= Contexto.EmpresaUsuariaBO.DtInicioControleAtivoPassivoEmContaGerencial Then

                        CaixaDAL._incluirLancamentoContaGerencial(Me.BDados, _
                                                     CaixaBO.CdPessoaUsuaria, _
                                                     CaixaBO.CdCaixa)
                    End If
                ElseIf IcExcluirLancamentoContaGerencial Then
                    CaixaDAL._excluirLancamentoContaGerencial(Me.BDados, _
                                                              CaixaBO.CdPessoaUsuaria, _
                                                              CaixaBO.CdCaixa)
                End If


                ' RFID card handling needs NoInterface 1, a pump automation object with
                ' IcExcluirCartaoFechamentoCaixa set, and the CBC06Identifid model. Moving from 1
                ' to above 1 removes the employee's card; moving from above 1 back to 1 adds it
                ' again.
                If (Contexto.NoInterface = 1) Then
                    If (Contexto.AutomacaoBombaBO IsNot Nothing) Then
                        If (Contexto.AutomacaoBombaBO.IcExcluirCartaoFechamentoCaixa) Then
                            If (Contexto.AutomacaoBombaBO.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.CBC06Identifid) Then
                                If (oCaixaBO_Anterior.CdSituacao = 1 AndAlso CaixaBO.CdSituacao > 1) Then
                                    If (Contexto.EmpresaUsuariaBO._existeControleResponsabilidadePorDesbloqueioDeBico()) Then
                                        ' The card is kept while
                                        ' _existeOutrosCaixaAbertoParaFuncionario reports another
                                        ' register for the same employee.
                                        If (Not CaixaDAL._existeOutrosCaixaAbertoParaFuncionario(Me.BDados,
                                                                                             CaixaBO.CdPessoaUsuaria,
                                                                                             CaixaBO.CdFuncionario)) Then
                                            Me._excluirCartaoRfIdNaAutomacao(CaixaBO.CdPessoaUsuaria, CaixaBO.CdFuncionario)
                                        End If
                                    End If

                                ElseIf (oCaixaBO_Anterior.CdSituacao > 1 AndAlso CaixaBO.CdSituacao = 1) Then
                                    If (Contexto.EmpresaUsuariaBO._existeControleResponsabilidadePorDesbloqueioDeBico()) Then
                                        Me._incluirCartaoRfIdNaAutomacao(CaixaBO.CdPessoaUsuaria, CaixaBO.CdFuncionario)
                                    End If
                                End If

                            ElseIf (Contexto.AutomacaoBombaBO.IcBloquearBicoQuandoFecharCaixa) Then
                            End If
                        End If
                    End If

                End If

                ' These stock calls receive CaixaBO.DtFechamento as it stands now. It is Nothing
                ' for a target of 2 or below, Now when crossing above 2, and otherwise the
                ' caller's value.
                If (CaixaBO.NoModoControleEstoqueProdutos <> 0) Then
                    CaixaDAL._ImportarEstoqueDeAberturaPV(Me.BDados, CaixaBO.CdPessoaUsuaria, CaixaBO.CdFuncionario, CaixaBO.DtFechamento, CaixaBO.NoSequencial)
                    CaixaDAL._calcularVendasPV(Me.BDados, CaixaBO.CdPessoaUsuaria, CaixaBO.CdFuncionario, CaixaBO.DtFechamento, CaixaBO.NoSequencial)
                End If

                ' After card sales are included for a target of 4, any card receipt still reported
                ' as not invoiced raises an error, which rolls back the whole transaction.
                If (CaixaBO.CdSituacao = 4 And IcIncluirVendaCartao) Then

                    Dim lstRecebimentoPorCartaoNaoFaturado As New List(Of RecebimentoBO)

                    lstRecebimentoPorCartaoNaoFaturado = Me._RecebimentoBP().RecebimentoPorCartaoNaoFaturado(CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)

                    If lstRecebimentoPorCartaoNaoFaturado.Count > 0 Then
                        Throw New System.Exception("Erro na geração do registro das vendas com cartão de crédito, tente novamente se o problema persistir será necessário colocar o caixa como 'FECHADO' e na sequencia com 'CONFERIDO'.")
                    End If

                End If
                ' Runs on every path that reaches this point, whatever the situation change.
                Me._excluirResponsabilidadeDeCaixaFechado(CaixaBO.CdPessoaUsuaria)

                '-----------------------------------------------------------------------
                'Atualizar em estoques de produtos a compra das mercadorias que entrou neste caixa e também as vendas do caixa em si (Produto/insumo).
                '-----------------------------------------------------------------------

                Me._atualizarEstoqueDaProducaoEInsumos(CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                '-----------------------------------------------------------------------
                Dim dcValorTotalAbastecimentoPendeteNovo As Decimal = _consultarValorTotalDeAbastecimentoPendente(CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                ' Re-reads the pending supply total after the stock update, using the same rule as
                ' the first check; a nonzero value outside partial reports rolls everything back.
                If dcValorTotalAbastecimentoPendeteNovo <> Decimal.Zero AndAlso
                   Not IcRelatorioParcialF11 Then
                    Throw New System.Exception(" 2-Existe um Valor Total : " &
                                              Format(dcValorTotalAbastecimentoPendeteNovo, "###,###,#00.00") &
                                               " de abastecimento pendente,que impede o fechamento do caixa")
                End If
                ' Only the "PDV" module resynchronises all records of the register, as the last
                ' step before commit.
                If NmModuloSistema = "PDV" Then
                    Call _ressincronizarTodosRegistrosDoCaixa(CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                End If
                ' Marks the scope as complete; the commit happens when the Using block disposes
                ' it, so this must stay the last statement in the scope.
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs whether or not an exception occurred, closing the connection reopened inside
            ' the scope.
            Call Me.BDados.FecharConexao()
        End Try

    End Sub
    ''' <summary>
    ''' Declared without a return type, so it returns Object. It passes through whatever
    ''' _atualizarEstoqueDaProducaoEInsumos returns, with the connection open only for the duration
    ''' of that call.
    ''' </summary>
    Public Function AtualizarEstoqueDaProducaoEInsumos(CdPessoaUsuaria As Integer, CdCaixa As Integer)
        Try
            Me.BDados.AbrirConexao()
            Return _atualizarEstoqueDaProducaoEInsumos(CdPessoaUsuaria, CdCaixa)

        Catch ex As Exception
            Throw ex
        Finally
            Call Me.BDados.FecharConexao()
        End Try

    End Function
End Class
