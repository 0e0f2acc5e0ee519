' Cash-register operations for the partial class CaixaBP: reading receipt detail rows, building
' calculation warnings, recording withdrawals, moving amounts between receipt forms and merging
' registers into one. Most public methods open the shared BDados connection, delegate to a DAL
' reader, an underscore-prefixed helper or a business object built on the same BDados, and close
' the connection in Finally, which runs whether the call succeeds or throws. The three adjustment
' and union methods write several records inside a TransactionScope created with RequiresNew,
' calling Complete only after the last write. Where an nfce is needed, it is looked up and
' validated before any connection or scope is opened, so a failed lookup throws without writing
' anything.
Imports BriviLio.Valor.DAL
Imports BriviLio.Valor.VO
Imports System.Transactions

Partial Public Class CaixaBP


#Region "Atributos"

#End Region
#Region "Procedimentos"

    ''' <summary>
    ''' Builds one VO per row of the DAL reader. A NULL column becomes 0 for numeric fields and ""
    ''' for text fields, so a row with a NULL Nm_Rede yields NmRede = "". With no rows the result is
    ''' an empty list rather than Nothing.
    ''' </summary>
    Public Function ConsultarRecebimentoCaixaSinteticoN3(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal NoTipoPagamento As Integer, ByVal CdTipoRecebimento As Integer) As List(Of CaixaRecebimentoSinteticoN3VO)
        Dim DAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL()
        ' Starts as Nothing so Finally can tell whether the DAL call got far enough to return a
        ' reader that needs closing.
        Dim dr As Common.DbDataReader = Nothing
        Dim lista As New List(Of CaixaRecebimentoSinteticoN3VO)
        Try

            ' The connection must be open before the DAL call, and it stays open while the loop
            ' reads every row.
            BDados.AbrirConexao()
            dr = DAL._consultarRecebimentoCaixaSinteticoN3(BDados, CdPessoaUsuaria, CdCaixa, NoTipoPagamento, CdTipoRecebimento)
            Do While (dr.Read)
                Dim vo As New CaixaRecebimentoSinteticoN3VO
                With vo
                    If Not dr.Item("No_Recebimento") Is DBNull.Value Then .NoRecebimento = dr.Item("No_Recebimento") Else .NoRecebimento = 0
                    If Not dr.Item("Nm_TipoRecebimento") Is DBNull.Value Then .NmTipoRecebimento = dr.Item("Nm_TipoRecebimento") Else .NmTipoRecebimento = ""
                    If Not dr.Item("Nm_GrupoRecebimento") Is DBNull.Value Then .NmGrupoRecebimento = dr.Item("Nm_GrupoRecebimento") Else .NmGrupoRecebimento = ""
                    If Not dr.Item("Hr_TransacaoHost") Is DBNull.Value Then .HrTransacaoHost = dr.Item("Hr_TransacaoHost") Else .HrTransacaoHost = ""
                    If Not dr.Item("No_Transacao") Is DBNull.Value Then .NoTransacao = dr.Item("No_Transacao") Else .NoTransacao = 0
                    If Not dr.Item("No_TransacaoTEF") Is DBNull.Value Then .NoTransacaoTEF = dr.Item("No_TransacaoTEF") Else .NoTransacaoTEF = 0
                    If Not dr.Item("Nm_Rede") Is DBNull.Value Then .NmRede = dr.Item("Nm_Rede") Else .NmRede = ""
                    If Not dr.Item("No_Autorizacao") Is DBNull.Value Then .NoAutorizacao = dr.Item("No_Autorizacao") Else .NoAutorizacao = 0
                    If Not dr.Item("Cd_Cmc7Rec") Is DBNull.Value Then .CdCmc7Rec = dr.Item("Cd_Cmc7Rec") Else .CdCmc7Rec = ""
                    If Not dr.Item("Cd_BancoRec") Is DBNull.Value Then .CdBancoRec = dr.Item("Cd_BancoRec") Else .CdBancoRec = ""
                    If Not dr.Item("Cd_AgenciaRec") Is DBNull.Value Then .CdAgenciaRec = dr.Item("Cd_AgenciaRec") Else .CdAgenciaRec = ""
                    If Not dr.Item("Cd_ContaRec") Is DBNull.Value Then .CdContaRec = dr.Item("Cd_ContaRec") Else .CdContaRec = ""
                    If Not dr.Item("Nm_IdDocumentoRec") Is DBNull.Value Then .NmIdDocumentoRec = dr.Item("Nm_IdDocumentoRec") Else .NmIdDocumentoRec = ""
                    If Not dr.Item("Vl_RecebimentoNaoTEF") Is DBNull.Value Then .VlRecebimentoNaoTEF = dr.Item("Vl_RecebimentoNaoTEF") Else .VlRecebimentoNaoTEF = 0
                    If Not dr.Item("Vl_RecebimentoTEF") Is DBNull.Value Then .VlRecebimentoTEF = dr.Item("Vl_RecebimentoTEF") Else .VlRecebimentoTEF = 0
                    If Not dr.Item("Vl_TotalRecebimento") Is DBNull.Value Then .VlTotalRecebimento = dr.Item("Vl_TotalRecebimento") Else .VlTotalRecebimento = 0
                    If Not dr.Item("No_TransacaoCancelada") Is DBNull.Value Then .NoTransacaoCancelada = dr.Item("No_TransacaoCancelada") Else .NoTransacaoCancelada = 0
                    If Not dr.Item("No_BinCartao") Is DBNull.Value Then .NoBinCartao = dr.Item("No_BinCartao") Else .NoBinCartao = 0
                    If Not dr.Item("Cd_Sangria") Is DBNull.Value Then .CdSangria = dr.Item("Cd_Sangria") Else .CdSangria = 0
                    If Not dr.Item("No_Identificacao") Is DBNull.Value Then .NoIdentificacao = dr.Item("No_Identificacao") Else .NoIdentificacao = 0
                End With
                ' Each row gets its own VO instance, so list entries never share state.
                lista.Add(vo)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection and, only when one was obtained, the reader, on both the
            ' success and the exception path.
            Me.BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
        Return lista
    End Function


    ''' <summary>
    ''' Opens the connection around the helper; Finally still runs after the Return inside Try, so
    ''' the connection is closed once the value is computed.
    ''' </summary>
    Public Function ConsultarValorTotalDeAbastecimentoPendente(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Decimal
        Try
            BDados.AbrirConexao()
            Return _consultarValorTotalDeAbastecimentoPendente(CdPessoaUsuaria, CdCaixa)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns the warnings as a single string, or an empty string when there are none. The
    ''' pending-refuelling correction runs first so that the pending amount read afterwards already
    ''' reflects it. If the TEF check returns text, a comma, a carriage return and item "01)" about
    ''' unused pre-receipts are appended to that text. A pending refuelling amount above zero adds
    ''' the next numbered item.
    ''' </summary>
    Public Function AdvertenciaCalculo(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As String
        Try
            BDados.AbrirConexao()
            _AbastecimentoBP()._corrigeAbastecimentoBaixadoComoPendente(CdPessoaUsuaria, CdCaixa)
            Dim lsadvertenciaDeCalculo As String = _TransacaoTEFBP()._errosTransacaoPreRecebimentoTefNaoVinculadoNfce(CdPessoaUsuaria, CdCaixa)
            ' Byte counter that starts at 0 and goes up by one per warning. Format "00" turns it
            ' into "01", "02" and so on.
            Dim lnCont As Byte
            If lsadvertenciaDeCalculo <> String.Empty Then
                If lsadvertenciaDeCalculo <> "" Then
                    lsadvertenciaDeCalculo += "," + vbCr
                End If
                lnCont += 1
                lsadvertenciaDeCalculo = lsadvertenciaDeCalculo + Format(lnCont, "00") + ") Existem pré-recebimento(s) não utilizados, isso interfere no cálculo do caixa"
            End If

            ' Read after the correction on the line that calls
            ' _corrigeAbastecimentoBaixadoComoPendente. Zero or a negative value adds no warning.
            Dim AdvertenciaDeCalculoAbastecimento As Decimal = _AbastecimentoBP()._valorAbastecimentoPendente(CdPessoaUsuaria, CdCaixa)
            If AdvertenciaDeCalculoAbastecimento > 0 Then
                If lsadvertenciaDeCalculo <> "" Then
                    lsadvertenciaDeCalculo += "," + vbCr
                End If
                lnCont += 1
                ' The amount uses the pattern ###,##0.00, so a pending value of 1234.5 is shown
                ' with two decimals and grouped thousands.
                lsadvertenciaDeCalculo += Format(lnCont, "00") + ") Existem um valor : " + Format(AdvertenciaDeCalculoAbastecimento, "###,##0.00") + " de abastecimento(s) pendentes, isso interfere no cálculo do caixa"
            End If

            Return lsadvertenciaDeCalculo

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Thin wrapper that opens the connection for _obterValorRecebimento. The adjustment methods
    ''' below call that same helper directly inside their own open connection.
    ''' </summary>
    Public Function ObterValorRecebimento(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal NoModoCalculoDinheiroNoCaixaVendasRecebimentos As Integer, ByVal CdTipoRecebimento As Integer) As Decimal
        Try
            BDados.AbrirConexao()
            Return _obterValorRecebimento(CdPessoaUsuaria, CdCaixa, NoModoCalculoDinheiroNoCaixaVendasRecebimentos, CdTipoRecebimento)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Loads the existing withdrawal by user and code before changing only its value. The other
    ''' properties then hold the loaded values when _alterar saves.
    ''' </summary>
    Public Sub AlterarSangria(ByVal CdPessoaUsuaria As Integer, ByVal CdSangria As Integer, ByVal VlSangria As Decimal)
        Try
            Me.BDados.AbrirConexao()
            With New SangriaBO(Me.BDados)
                .CdPessoaUsuaria = CdPessoaUsuaria
                .CdSangria = CdSangria
                ._consultar()
                .VlSangria = VlSangria
                ._alterar()
            End With
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Inserts a new withdrawal record. CdSangria is set to 0 before _incluir, and the remaining
    ''' fields come straight from the arguments.
    ''' </summary>
    Public Sub AtualizarValorDeSangriaNaoRegistrada(ByVal CdPessoaUsuaria As Integer,
                                                    ByVal DtEmissao As DateTime,
                                                    ByVal CdTipoSangria As Integer,
                                                    ByVal CdTipoRecebimento As Integer,
                                                    ByVal CdCaixa As Integer,
                                                    ByVal VlSangria As Decimal)
        Try
            Me.BDados.AbrirConexao()
            With New SangriaBO(Me.BDados)
                .CdSangria = 0
                .CdPessoaUsuaria = CdPessoaUsuaria
                .CdTipoSangria = CdTipoSangria
                .CdTipoRecebimento = CdTipoRecebimento
                .CdCaixa = CdCaixa
                .VlSangria = VlSangria
                ._incluir()
            End With
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Rebalances one non-cash receipt form to the new value VlNovaFormaRecebimento. It writes two
    ''' opposite-signed receipts against one nfce of the register, so the amounts added sum to zero.
    ''' </summary>
    Public Sub AjustarFormaRecebimentoNaoDinheiro(ByVal CdPessoaUsuaria As Integer,
                                                  ByVal CdCaixa As Integer,
                                                  ByVal CdTipoRecebimento As Integer,
                                                  ByVal NoModoCalculoDinheiroNoCaixaVendasRecebimentos As Integer,
                                                  ByVal VlNovaFormaRecebimento As Decimal)
        ' The nfce list is fetched before any connection or transaction is opened here. An empty
        ' list stops the adjustment with an exception.
        Dim Notas As List(Of NotaSaidaBO) = _NotaSaidaBP().Consultar(CdPessoaUsuaria, 0, 0, "", "", Nothing, Nothing, -1, "", "", False, False, False, -1, "", "(0,1,4)", 10, CdCaixa, 0)
        If Notas.Count = 0 Then Throw New Exception("Não existe 'nfce' neste caixa, não é permitido fazer ajuste de recebimento")
        ' Find takes the first note whose CdTipoVenda is from 21 to 58 inclusive. If no note falls
        ' in that range, the next line throws.
        Dim NotaSaida As NotaSaidaBO = Notas.Find(Function(Nota As NotaSaidaBO) Nota.CdTipoVenda > 20 And Nota.CdTipoVenda < 59)
        If NotaSaida Is Nothing Then Throw New Exception("Não existe 'nfce' com tipo de venda válido neste caixa, não é permitido fazer ajuste de recebimento")
        Try
            ' RequiresNew gives the two inserts their own transaction, apart from any ambient one.
            ' The connection is opened inside the scope.
            Using escopoTransacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' Current total of the chosen receipt form. Both entries below are derived from
                ' it.
                Dim VlRecebimentoNaoSeraAlterado As Decimal = _obterValorRecebimento(CdPessoaUsuaria, CdCaixa, NoModoCalculoDinheiroNoCaixaVendasRecebimentos, CdTipoRecebimento)
                ' First entry goes to receipt type 5 (the existing comment marks it ROTATIVO) for
                ' the current value minus the new value.
                With New RecebimentoBO(Me.BDados)

                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .TpDocDebito = 20
                    .CdTipoRecebimento = 5 'ROTATIVO
                    .NmIdDocumentoRec = "AJUSTE " + Format(Now, "ddMMyyHHmmss")
                    .CdTipoNF = NotaSaida.CdTipoNF
                    .NoNota = NotaSaida.NoNota
                    .TpOperacao = 0 '0-recebimento 1-estorno recebimento
                    .DtRecebimento = NotaSaida.dtEmissao
                    ' Example: current 100 and new 80 give +20 here and −20 in the second entry.
                    ' With new 130, this entry is −30 and the second is +30.
                    .VlRecebimento = VlRecebimentoNaoSeraAlterado - VlNovaFormaRecebimento
                    .QtDiasAtraso = 0
                    .VlAmortizacao = VlRecebimentoNaoSeraAlterado - VlNovaFormaRecebimento
                    .VlJurosRec = 0.0
                    .TxMoraRec = 0.0
                    .DtLancamento = Now.Date
                    .CdCaixa = CdCaixa
                    .NoSangria = 0
                    .IcAjusteTipoRecebimento = True
                    ._incluir()
                End With
                ' Second entry goes to the chosen form with the opposite sign, which brings its
                ' total from the current value to VlNovaFormaRecebimento.
                With New RecebimentoBO(Me.BDados)

                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .TpDocDebito = 20
                    .CdTipoRecebimento = CdTipoRecebimento
                    ' Both entries share the "AJUSTE " prefix plus a timestamp down to the second,
                    ' and are flagged with IcAjusteTipoRecebimento.
                    .NmIdDocumentoRec = "AJUSTE " + Format(Now, "ddMMyyHHmmss")
                    .CdTipoNF = NotaSaida.CdTipoNF
                    .NoNota = NotaSaida.NoNota
                    .TpOperacao = 0 '0-recebimento 1-estorno recebimento
                    .DtRecebimento = NotaSaida.dtEmissao
                    .VlRecebimento = VlNovaFormaRecebimento - VlRecebimentoNaoSeraAlterado
                    .QtDiasAtraso = 0
                    .VlAmortizacao = VlNovaFormaRecebimento - VlRecebimentoNaoSeraAlterado
                    .VlJurosRec = 0.0
                    .TxMoraRec = 0.0
                    .DtLancamento = Now.Date
                    .CdCaixa = CdCaixa
                    .NoSangria = 0
                    .IcAjusteTipoRecebimento = True
                    ._incluir()

                End With
                ' Reached only after both inserts. An exception in either leaves the scope
                ' uncompleted, so its transaction is rolled back on disposal.
                escopoTransacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' For cash adjustments, writes no receipts. It records the gap between the current and new
    ''' values as surplus or shortage on the register itself.
    ''' </summary>
    Public Sub AjustarFormaRecebimentoDinheiroControlePorRecebimento(ByVal CdPessoaUsuaria As Integer,
                                                                     ByVal CdCaixa As Integer,
                                                                     ByVal NoSequencial As Integer,
                                                                     ByVal CdTipoRecebimento As Integer,
                                                                     ByVal NoModoCalculoDinheiroNoCaixaVendasRecebimentos As Integer,
                                                                     ByVal VlNovaFormaRecebimento As Decimal)
        Try
            Me.BDados.AbrirConexao()
            ' Must run before the register is loaded, since the difference below depends on it.
            Dim VlRecebimentoNaoSeraAlterado As Decimal = _obterValorRecebimento(CdPessoaUsuaria, CdCaixa, NoModoCalculoDinheiroNoCaixaVendasRecebimentos, CdTipoRecebimento)
            With New CaixaBO(Me.BDados)
                .CdPessoaUsuaria = CdPessoaUsuaria
                .CdCaixa = CdCaixa
                .NoSequencial = NoSequencial
                ' Loads the register identified by user, register code and sequence number, so
                ' _alterar saves that same row.
                ._consultarCaixa(True)

                ' Example: current 100 and new 120 give −20, so the surplus becomes "20,00"
                ' formatted and the shortage "0,00". Current 100 and new 90 give a shortage of 10
                ' instead. Equal values also take the Else branch and give two zeros.
                If (VlRecebimentoNaoSeraAlterado - VlNovaFormaRecebimento) < 0 Then
                    .VlSobraSangria = Format(VlNovaFormaRecebimento - VlRecebimentoNaoSeraAlterado, "###,###,##0.00")
                    .VlFaltaSangria = "0,00"
                Else
                    .VlSobraSangria = "0,00"
                    .VlFaltaSangria = Format(VlRecebimentoNaoSeraAlterado - VlNovaFormaRecebimento, "###,###,##0.00")
                End If
                ._alterar()

            End With

            ' Runs after _alterar while the connection is still open, so it sees the saved surplus
            ' and shortage.
            ObterTotalRecebidoPorCaixa(CdPessoaUsuaria, CdCaixa)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Moves VlAjuste from one receipt form to another. It adds +VlAjuste to the target form and
    ''' −VlAjuste to the source form against the same nfce, inside one transaction.
    ''' </summary>
    Public Sub TransferenciaEntreFormasRecebimento(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal CdTipoRecebimentoEstornar As Integer, ByVal CdTipoRecebimentoAcrescentar As Integer, ByVal NoModoCalculoDinheiroNoCaixaVendasRecebimentos As Integer, ByVal VlAjuste As Decimal)

        ' Same nfce lookup and checks as in AjustarFormaRecebimentoNaoDinheiro, done before the
        ' scope is opened.
        Dim Notas As List(Of NotaSaidaBO) = _NotaSaidaBP().Consultar(CdPessoaUsuaria, 0, 0, "", "", Nothing, Nothing, -1, "", "", False, False, False, -1, "", "(0,1,4)", 10, CdCaixa, 0)
        If Notas.Count = 0 Then Throw New Exception("Não existe 'nfce' neste caixa, não é permitido fazer ajuste de recebimento")
        Dim NotaSaida As NotaSaidaBO = Notas.Find(Function(Nota As NotaSaidaBO) Nota.CdTipoVenda > 20 And Nota.CdTipoVenda < 59)
        If NotaSaida Is Nothing Then Throw New Exception("Não existe 'nfce' com tipo de venda válido neste caixa, não é permitido fazer ajuste de recebimento")
        Try

            Using escopoTransacaoAbastecimentos As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' The credit to the target form is written first, marked "ACR.AJUSTE".
                With New RecebimentoBO(Me.BDados)
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .TpDocDebito = 20
                    .CdTipoNF = NotaSaida.CdTipoNF
                    .NoNota = NotaSaida.NoNota
                    .CdTipoRecebimento = CdTipoRecebimentoAcrescentar
                    .NmIdDocumentoRec = "ACR.AJUSTE"
                    .TpOperacao = 0 '0-recebimento 1-estorno recebimento
                    .DtRecebimento = NotaSaida.dtEmissao
                    .VlRecebimento = VlAjuste
                    .QtDiasAtraso = 0
                    .VlAmortizacao = VlAjuste
                    .VlJurosRec = 0.0
                    .TxMoraRec = 0.0
                    .DtLancamento = Now.Date
                    .CdCaixa = CdCaixa
                    .NoSangria = 0
                    .IcAjusteTipoRecebimento = True
                    ' Runs before each _incluir, so a rejected transfer throws before that record
                    ' is written.
                    .VerificarSePodeAceitarTransferenciaEntreFormas()
                    ._incluir()
                End With

                ' The debit to the source form is stored as a receipt with TpOperacao 0 and a
                ' negative value, not as a TpOperacao 1 reversal.
                With New RecebimentoBO(Me.BDados)
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .TpDocDebito = 20
                    .CdTipoNF = NotaSaida.CdTipoNF
                    .NoNota = NotaSaida.NoNota
                    .CdTipoRecebimento = CdTipoRecebimentoEstornar
                    .NmIdDocumentoRec = "ESTORNO AJUSTE"
                    .TpOperacao = 0 '0-recebimento 1-estorno recebimento
                    .DtRecebimento = NotaSaida.dtEmissao
                    ' Example: VlAjuste 50 gives +50 to the target form above and −50 here, so the
                    ' register total does not change.
                    .VlRecebimento = (VlAjuste * -1)
                    .QtDiasAtraso = 0
                    .VlAmortizacao = (VlAjuste * -1)
                    .VlJurosRec = 0.0
                    .TxMoraRec = 0.0
                    .DtLancamento = Now.Date
                    .CdCaixa = CdCaixa
                    .NoSangria = 0
                    .IcAjusteTipoRecebimento = True
                    .VerificarSePodeAceitarTransferenciaEntreFormas()
                    ._incluir()
                End With

                ' Completed only after both records pass validation and are inserted. A throw from
                ' the second validation therefore rolls back the first insert as well.
                escopoTransacaoAbastecimentos.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Works on BDados without opening or closing a connection itself. Returns True when no check
    ''' fails; otherwise it throws with a message telling the user what to do.
    ''' </summary>
    Public Function VerificarConsistenciaDeTotalizacao(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal NoModoCalculoDinheiroNoCaixaVendasRecebimentos As Integer, ByVal NoSequencial As Integer) As Boolean
        With New CaixaBO(Me.BDados)
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdCaixa = CdCaixa
            .NoSequencial = NoSequencial
            ._consultarCaixa(True)
            ' The totalisation check applies only when CdSituacao is 3 or higher
            ' (fechado/conferido). A register in a lower situation skips it.
            If .CdSituacao >= 3 Then 'caixa fechado/conferido
                If _erroTotalizacaoDoCaixa(.CdPessoaUsuaria, .CdCaixa, NoModoCalculoDinheiroNoCaixaVendasRecebimentos).Count > 0 Then
                    Throw New Exception("Existe erro na totalização, e necessário alterar o caixa para corrigir")
                End If
            End If
            ' The check for receipts without a fiscal coupon or nfce runs in every situation,
            ' after the totalisation check.
            If _existeRecebimentoSemCupomOuNotaSaida(.CdPessoaUsuaria, .CdCaixa).Count > 0 Then
                Throw New Exception("Existe erro na totalização, Existe recebimento sem cupom fiscal, e necessário alterar a situação para aberto, salvar e na sequencia alterar novamente para fechado ou conferido")
            End If
        End With
        Return True
    End Function

    Public Function VerificarRecebimentosETroco(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByRef DsResultado As String) As Boolean

    End Function

    ''' <summary>
    ''' Returns Nothing when the DAL reader yields no row. When a row exists, it returns a CaixaBO
    ''' bound to the same BDados.
    ''' </summary>
    Public Function TotalCupomCancelado(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As CaixaBO 'total de cupons cancelados
        Dim DAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim Caixa As CaixaBO = Nothing
        Try
            Me.BDados.AbrirConexao()
            dr = DAL._totalCupomCanceldo(BDados, CdPessoaUsuaria, CdCaixa)
            If dr.Read Then
                Caixa = New CaixaBO(Me.BDados)
            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
        Return Caixa
    End Function

    ''' <summary>
    ''' Returns the text from _processoQueImpedemFechamentoDoCaixa, or String.Empty if that call
    ''' produced nothing to assign.
    ''' </summary>
    Public Function VerificaSeExisteTransacaoTEFNaoVinculadoANota(CdPessoaUsuaria As Integer, CdCaixa As Integer) As String
        Dim lsResultado As String = String.Empty
        Try
            Me.BDados.AbrirConexao
            lsResultado = _processoQueImpedemFechamentoDoCaixa(CdPessoaUsuaria, CdCaixa)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        Return lsResultado
    End Function

    ''' <summary>
    ''' Runs the resynchronisation helper for the register while the connection is open.
    ''' </summary>
    Public Function RessincronizarTodosRegistrosDoCaixa(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As String
        Dim lsResultado As String = String.Empty
        Try
            Me.BDados.AbrirConexao
            _ressincronizarTodosRegistrosDoCaixa(CdPessoaUsuaria, CdCaixa)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        Return lsResultado
    End Function

    ''' <summary>
    ''' This and the next four methods are wrappers: each opens the connection, returns the helper's
    ''' result and closes the connection in Finally.
    ''' </summary>
    Public Function ValidacaoCaixa(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As String
        Try
            BDados.AbrirConexao()
            Return _validacaoCaixa(CdPessoaUsuaria, CdCaixa)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    Public Function ConsultarPreRecebimentoPendenteDoCaixa(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As String
        Try
            BDados.AbrirConexao()
            Return _consultarPreRecebimentoPendenteDoCaixa(CdPessoaUsuaria, CdCaixa)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    Public Function ConsultarPreAbastecimentoPendenteDoCaixa(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As String
        Try
            BDados.AbrirConexao()
            Return _consultarPreAbastecimentoPendenteDoCaixa(CdPessoaUsuaria, CdCaixa)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    Public Function ObterAbatecimentoPendentePorCaixa(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Decimal
        Try
            BDados.AbrirConexao()
            Return _obterAbatecimentoPendentePorCaixa(CdPessoaUsuaria, CdCaixa)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    Public Function VerificarSeExisteNotaSaidaParaAjustarPreRecebimento(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Decimal
        Try
            BDados.AbrirConexao()
            Return _verificarSeExisteNotaSaidaParaAjustarPreRecebimento(CdPessoaUsuaria, CdCaixa)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Each row becomes a CaixaBO carrying only CdCaixa, taken from Cd_CaixaOrigem, with 0 when it
    ''' is NULL. An empty result gives an empty list.
    ''' </summary>
    Public Function CaixaUnidoAEsse(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As List(Of CaixaBO)
        Dim DAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim lista As New List(Of CaixaBO)
        Try
            Me.BDados.AbrirConexao()
            dr = DAL._caixaUnidoAEsse(BDados, CdPessoaUsuaria, CdCaixa)
            Do While dr.Read()
                Dim vo As New CaixaBO(BDados)
                With vo
                    If Not dr.Item("Cd_CaixaOrigem") Is DBNull.Value Then .CdCaixa = dr.Item("Cd_CaixaOrigem") Else .CdCaixa = 0
                End With
                lista.Add(vo)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
        Return lista
    End Function

    ''' <summary>
    ''' Creates a new register flagged as a union and links to it the registers listed in DsCaixa.
    ''' Both steps run in one RequiresNew transaction, so a failure while linking also discards the
    ''' new register.
    ''' </summary>
    Public Sub SalvarUniaoCaixa(ByVal CdPessoaUsuaria As Integer, ByVal CdFuncionario As Integer, ByVal DtAbertura As Date, DsCaixa As String)
        Try
            Using escopoTransacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                With New CaixaBO(Me.BDados)
                    ' The new union register starts in situation 1.
                    .CdSituacao = 1
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .CdFuncionario = CdFuncionario
                    .DtAbertura = DtAbertura
                    ' Opening and closing times are both set to the current time.
                    .HrAbertura = Format(Now, "HH:mm:ss")
                    .HrFechamento = Format(Now, "HH:mm:ss")
                    .IcUniaoDeCaixa = True
                    ' The sequence number is computed from user, employee and opening date before
                    ' _incluir, so the insert carries it.
                    .NoSequencial = _obterSequencialDoCaixa(CdPessoaUsuaria, CdFuncionario, DtAbertura)
                    ._incluir()
                    ' Called after _incluir, so the new register exists when the others are joined
                    ' to it.
                    ._UnirCaixasAEsseCaixa(DsCaixa)
                End With
                escopoTransacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region

End Class
