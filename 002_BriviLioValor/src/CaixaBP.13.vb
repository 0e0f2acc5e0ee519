' Handles cash-register closing tasks. It reverses bank-account entries that transfer receipts
' created and refreshes the affected account balances. It rewrites the cash and cash-supply rows
' of the general cash book, checks the cash totals for differences, and queues card-identification
' messages for the pump automation module. Most methods get an ICaixaDAL from FabricaDeDados and
' pass it the instance's BDados. The reader-based methods share one pattern: open a DbDataReader,
' map each row into a value object with DBNull replaced by 0 or String.Empty, and close the reader
' in Finally whether or not mapping failed.
Imports BriviLio.Valor.Comum
Imports System.Transactions
Imports BriviLio.ValorNFe
Imports Boleto.Net

Partial Public Class CaixaBP

    ''' <summary>
    ''' Works in two phases. First it deletes the bank-account entries linked to the register's
    ''' transfer receipts, but only entries that are not reconciled. Then it reloads each bank
    ''' account those receipts point to and recomputes its balance. The balance phase runs after the
    ''' deletions, so each recomputation starts from the entries that remain.
    ''' </summary>
    Private Sub _excluirCreditoContaBanco(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)

        Dim oDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL()
        Dim oLanCcBancariaBO As New LanCcBancariaBO(BDados)
        Dim oListRecebimentoBO As New List(Of RecebimentoBO)

        ' Each returned receipt may or may not carry a bank-account entry number; the loop below
        ' uses that number to decide whether there is anything to remove.
        oListRecebimentoBO = Me._RecebimentoBP._recebimentoTransferenciaBanco(CdPessoaUsuaria, CdCaixa, False)

        For Each oRecebimentoBO As RecebimentoBO In oListRecebimentoBO

            With oRecebimentoBO

                ' Zero or a negative number means the receipt has no linked bank entry, so nothing
                ' is loaded or deleted for it.
                If (.NoLanCcBancaria > 0) Then

                    ' One LanCcBancariaBO is reused for every receipt. Both key fields are
                    ' overwritten on each pass before _consultar, so the previous receipt's data
                    ' is replaced rather than carried into this lookup.
                    With oLanCcBancariaBO
                        .CdPessoaUsuaria = oRecebimentoBO.CdPessoaUsuaria
                        .NoLanCcBancaria = oRecebimentoBO.NoLanCcBancaria
                        Call ._consultar()

                        ' A reconciled entry is left in place, so a bank statement that has
                        ' already been matched is not altered; its receipt is still covered by the
                        ' balance refresh below.
                        If (Not .IcConciliado) Then
                            Call ._excluir()
                        End If

                    End With

                End If

            End With

        Next oRecebimentoBO

        ' As in the first loop, one ConBanBO is reused, and its account keys are reassigned on
        ' every pass before _consultar.
        Dim oConBanBO As New ConBanBO(BDados)

        Dim oListRecebimentoBOConBan As New List(Of RecebimentoBO)
        ' This list comes from a separate query on the same register, so it can include accounts
        ' whose entries were just deleted above as well as reconciled ones that were kept.
        oListRecebimentoBOConBan = Me._RecebimentoBP._conBanEmRecebimentoTransferenciaBanco(CdPessoaUsuaria, CdCaixa)

        For Each oRecebimentoBO As RecebimentoBO In oListRecebimentoBOConBan

            With oConBanBO

                .CdPessoaUsuaria = oRecebimentoBO.CdPessoaUsuaria
                .CdBanco = oRecebimentoBO.CdBancoRec
                .CdAgencia = oRecebimentoBO.CdAgenciaRec
                ' The account code on the receipt is converted with CInt because ConBanBO holds
                ' CdConta as an Integer.
                .CdConta = CInt(oRecebimentoBO.CdContaRec)
                Call ._consultar()
                ' The balance is recomputed from the date of the last managerial closing, fetched
                ' again for every receipt. If two receipts name the same bank, agency and account,
                ' that account's balance is recalculated twice with the same inputs.
                ._AtualizaSaldoConBan(.CdPessoaUsuaria, .CdBanco, .CdAgencia, .CdConta, Me._fechamentoDiarioBP._obterDataDoUltimoFechamentoGerencial(CdPessoaUsuaria))

            End With

        Next oRecebimentoBO

    End Sub

    ''' <summary>
    ''' Keeps the cash row of the general cash book (sequence 1) equal to the cash received and not
    ''' yet withdrawn. The calculation mode is passed unchanged to the DAL, which decides how sales
    ''' and receipts enter that amount.
    ''' </summary>
    Private Sub _atualizarValorDoDinheiroCaixaGeral(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal NoModoCalculoDinheiroNoCaixaVendasRecebimentos As Integer)

        Dim oDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL()
        Dim oLanCaixaGeralBO As New LanCaixaGeralBO(BDados)
        ' The amount depends on NoModoCalculoDinheiroNoCaixaVendasRecebimentos. The same mode must
        ' also reach _existeErroLancamentoCaixaGeral and _erroTotalizacaoDoCaixa, or the three
        ' results will not agree.
        Dim VlDinheiro As Decimal = oDAL._valorRecebimentosEmDinheiroNaoSangrado(BDados, CdPessoaUsuaria, CdCaixa, NoModoCalculoDinheiroNoCaixaVendasRecebimentos)

        ' A zero or negative amount removes the existing cash entry.
        If (VlDinheiro <= 0) Then

            Me._excluirDinheiroCaixaGeral(CdPessoaUsuaria, CdCaixa)

        ElseIf (VlDinheiro > 0) Then

            With oLanCaixaGeralBO
                .CdPessoaUsuaria = CdPessoaUsuaria
                .CdCaixa = CdCaixa
                .NoSequenciaLancamentoCaixa = 1 '1 - Dinheiro
                ' The existing row is loaded before the value is set, so _alterar writes back that
                ' row's other fields unchanged and only VlLancamento changes. For example, an
                ' amount of 200.00 is stored as 200.00.
                Call ._consultar()
                .VlLancamento = VlDinheiro
                Call ._alterar()
            End With

        End If

    End Sub

    ''' <summary>
    ''' Keeps the supply row of the general cash book (sequence 2) in line with the cash supply not
    ''' yet posted to it. The row is deleted when there is nothing to post.
    ''' </summary>
    Private Sub _atualizarValorDoSuprimentoCaixaGeral(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)

        Dim oDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL()
        Dim oLanCaixaGeralBO As New LanCaixaGeralBO(BDados)
        ' Unlike the cash query, this DAL call receives only the register code and not
        ' CdPessoaUsuaria.
        Dim VlSuprimento As Decimal = oDAL._valorSuprimentoEmDinheiroNaoLancadoCaixaGeral(BDados, CdCaixa)

        ' As for cash, zero also removes the supply entry. The ElseIf below is therefore always
        ' true once reached.
        If (VlSuprimento <= 0) Then

            Me._excluirSuprimentoCaixaGeral(CdPessoaUsuaria, CdCaixa)

        ElseIf (VlSuprimento > 0) Then

            With oLanCaixaGeralBO

                .CdPessoaUsuaria = CdPessoaUsuaria
                .CdCaixa = CdCaixa
                .NoSequenciaLancamentoCaixa = 2 '2 - Suprimento
                ' The existing row is loaded first so that only the amount changes when it is
                ' saved.
                Call ._consultar()
                ' Supply is stored with its sign flipped, while cash is stored as-is. For example,
                ' a supply of 150.00 becomes -150.00.
                .VlLancamento = VlSuprimento * -1
                Call ._alterar()

            End With

        End If

    End Sub

    ''' <summary>
    ''' Reports an error when the DAL finds any difference in the general cash book, in either
    ''' direction. A difference of 0.01 or -0.01 both return True; only an exact zero returns False.
    ''' </summary>
    Private Function _existeErroLancamentoCaixaGeral(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal NoModoCalculoDinheiroNoCaixaVendasRecebimentos As Integer) As Boolean

        Dim oDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL()
        Dim VlOutrosCreditos As Decimal = oDAL._diferencaLancamentoCaixaGeral(BDados, CdPessoaUsuaria, CdCaixa, NoModoCalculoDinheiroNoCaixaVendasRecebimentos)

        If (VlOutrosCreditos <> 0) Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Looks up the employee's RFID card and queues a text message for the module named "GAB" on
    ''' the pump automation computer, asking it to register the card.
    ''' </summary>
    Private Sub _incluirCartaoRfIdNaAutomacao(ByVal CdPessoaUsuaria As Integer, ByVal CdFuncionario As Integer)

        Dim oCartaoRfIdBO As New CartaoRfIdBO(BDados)
        With oCartaoRfIdBO
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdFuncionario = CdFuncionario
            ' _obterCartaoRfid fills DsIdentificadorCartao, which is the only card field the
            ' include message uses.
            Call ._obterCartaoRfid()
        End With

        Dim oMensagemModuloSistemaBO As New MensagemModuloSistemaBO(BDados)
        ' ToLongTimeString formats the current time with the long time pattern of the current
        ' culture, so the text of this first field depends on the machine's regional settings.
        Dim DsHoraMensagem As String = Now.ToLongTimeString()

        With oMensagemModuloSistemaBO
            .NmComputador = Contexto.AutomacaoBombaBO.NmComputadorAutomacao
            .NmModuloSistema = "GAB"
            ' The message is three semicolon-separated fields: the time, the command name, and the
            ' card identifier.
            .DsMensagem = DsHoraMensagem + ";" + "IncluirCartaoDeIdentificacao" + ";" + oCartaoRfIdBO.DsIdentificadorCartao
            Call ._incluir()
        End With

    End Sub

    ''' <summary>
    ''' Same flow as the include method, but the message asks the automation module to remove the
    ''' card.
    ''' </summary>
    Private Sub _excluirCartaoRfIdNaAutomacao(ByVal CdPessoaUsuaria As Integer, ByVal CdFuncionario As Integer)

        Dim oCartaoRfIdBO As New CartaoRfIdBO(BDados)
        With oCartaoRfIdBO
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdFuncionario = CdFuncionario
            Call ._obterCartaoRfid()
        End With

        Dim oMensagemModuloSistemaBO As New MensagemModuloSistemaBO(BDados)
        Dim DsHoraMensagem As String = Now.ToLongTimeString()

        With oMensagemModuloSistemaBO
            .NmComputador = Contexto.AutomacaoBombaBO.NmComputadorAutomacao
            .NmModuloSistema = "GAB"
            ' The remove message has a fourth field, the card's registration position converted
            ' with CStr, in addition to the identifier.
            .DsMensagem = DsHoraMensagem + ";" + "ExcluirCartaoDeIdentificacao" + ";" + oCartaoRfIdBO.DsIdentificadorCartao + ";" + CStr(oCartaoRfIdBO.NoPosicaoRegistro)
            Call ._incluir()
        End With

    End Sub

    ''' <summary>
    ''' Passes only the user code, so the DAL's deletion is not limited to any one register.
    ''' </summary>
    Private Sub _excluirResponsabilidadeDeCaixaFechado(ByVal CdPessoaUsuaria As Integer)

        Dim oCaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL()
        Call oCaixaDAL._excluirResponsabilidadeDeCaixaFechado(BDados, CdPessoaUsuaria)

    End Sub

    ''' <summary>
    ''' Returns the integer from the DAL unchanged; its meaning is set by the DAL.
    ''' </summary>
    Private Function _atualizarEstoqueDaProducaoEInsumos(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Integer

        Dim oCaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL()

        Return oCaixaDAL._atualizarEstoqueDaProducaoEInsumos(BDados, CdPessoaUsuaria, CdCaixa)

    End Function

    ''' <summary>
    ''' Reads the DAL's totals for the register into TotalizacaoCaixaVO objects, one per row. If the
    ''' query returns no rows, the result is an empty list.
    ''' </summary>
    Private Function _erroTotalizacaoDoCaixa(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal NoModoCalculoDinheiroNoCaixaVendasRecebimentos As Integer) As List(Of TotalizacaoCaixaVO)

        Dim oCaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL()
        Dim oDbDataReader As System.Data.Common.DbDataReader = Nothing
        Dim oListTotalizacaoCaixaVO As New List(Of TotalizacaoCaixaVO)

        Try

            ' Receives the same cash calculation mode as _atualizarValorDoDinheiroCaixaGeral, so
            ' both use one definition of cash.
            oDbDataReader = oCaixaDAL._erroTotalizacaoDoCaixa(BDados, CdPessoaUsuaria, CdCaixa, NoModoCalculoDinheiroNoCaixaVendasRecebimentos)

            While oDbDataReader.Read()

                Dim oTotalizacaoCaixaVO As New TotalizacaoCaixaVO

                With oTotalizacaoCaixaVO

                    ' Each total comes as a pair, a plain column and one ending in "2", and both
                    ' are copied into matching properties. A NULL in either column becomes 0D, so
                    ' a missing total cannot be told apart from a real zero.
                    If (oDbDataReader("Vl_TotServicos") IsNot DBNull.Value) Then
                        .VlTotServicos = CDec(oDbDataReader("Vl_TotServicos"))
                    Else
                        .VlTotServicos = 0D
                    End If

                    If (oDbDataReader("Vl_TotServicos2") IsNot DBNull.Value) Then
                        .VlTotServicos2 = CDec(oDbDataReader("Vl_TotServicos2"))
                    Else
                        .VlTotServicos2 = 0D
                    End If

                    If (oDbDataReader("Vl_TotCombustiveisVend") IsNot DBNull.Value) Then
                        .VlTotCombustiveisVend = CDec(oDbDataReader("Vl_TotCombustiveisVend"))
                    Else
                        .VlTotCombustiveisVend = 0D
                    End If

                    If (oDbDataReader("Vl_TotCombustiveisVend2") IsNot DBNull.Value) Then
                        .VlTotCombustiveisVend2 = CDec(oDbDataReader("Vl_TotCombustiveisVend2"))
                    Else
                        .VlTotCombustiveisVend2 = 0D
                    End If

                    If (oDbDataReader("Vl_TotProdutosVend") IsNot DBNull.Value) Then
                        .VlTotProdutosVend = CDec(oDbDataReader("Vl_TotProdutosVend"))
                    Else
                        .VlTotProdutosVend = 0D
                    End If

                    If (oDbDataReader("Vl_TotProdutosVend2") IsNot DBNull.Value) Then
                        .VlTotProdutosVend2 = CDec(oDbDataReader("Vl_TotProdutosVend2"))
                    Else
                        .VlTotProdutosVend2 = 0D
                    End If

                    If (oDbDataReader("Vl_TotContasRec") IsNot DBNull.Value) Then
                        .VlTotContasRec = CDec(oDbDataReader("Vl_TotContasRec"))
                    Else
                        .VlTotContasRec = 0D
                    End If

                    If (oDbDataReader("Vl_TotContasRec2") IsNot DBNull.Value) Then
                        .VlTotContasRec2 = CDec(oDbDataReader("Vl_TotContasRec2"))
                    Else
                        .VlTotContasRec2 = 0D
                    End If

                    If (oDbDataReader("Vl_Recebimentos") IsNot DBNull.Value) Then
                        .VlRecebimentos = CDec(oDbDataReader("Vl_Recebimentos"))
                    Else
                        .VlRecebimentos = 0D
                    End If

                    If (oDbDataReader("Vl_Recebimentos2") IsNot DBNull.Value) Then
                        .VlRecebimentos2 = CDec(oDbDataReader("Vl_Recebimentos2"))
                    Else
                        .VlRecebimentos2 = 0D
                    End If

                    If (oDbDataReader("Vl_Vales") IsNot DBNull.Value) Then
                        .VlVales = CDec(oDbDataReader("Vl_Vales"))
                    Else
                        .VlVales = 0D
                    End If

                    If (oDbDataReader("Vl_Vales2") IsNot DBNull.Value) Then
                        .VlVales2 = CDec(oDbDataReader("Vl_Vales2"))
                    Else
                        .VlVales2 = 0D
                    End If

                    If (oDbDataReader("Vl_VendaCredito") IsNot DBNull.Value) Then
                        .VlVendaCredito = CDec(oDbDataReader("Vl_VendaCredito"))
                    Else
                        .VlVendaCredito = 0D
                    End If

                    If (oDbDataReader("Vl_VendaCredito2") IsNot DBNull.Value) Then
                        .VlVendaCredito2 = CDec(oDbDataReader("Vl_VendaCredito2"))
                    Else
                        .VlVendaCredito2 = 0D
                    End If

                    If (oDbDataReader("Vl_AbastecimentosPendentes") IsNot DBNull.Value) Then
                        .VlAbastecimentosPendentes = CDec(oDbDataReader("Vl_AbastecimentosPendentes"))
                    Else
                        .VlAbastecimentosPendentes = 0D
                    End If

                    If (oDbDataReader("Vl_AbastecimentosPendentes2") IsNot DBNull.Value) Then
                        .VlAbastecimentosPendentes2 = CDec(oDbDataReader("Vl_AbastecimentosPendentes2"))
                    Else
                        .VlAbastecimentosPendentes2 = 0D
                    End If

                    If (oDbDataReader("Vl_OutrosDebitos") IsNot DBNull.Value) Then
                        .VlOutrosDebitos = CDec(oDbDataReader("Vl_OutrosDebitos"))
                    Else
                        .VlOutrosDebitos = 0D
                    End If

                    If (oDbDataReader("Vl_OutrosDebitos2") IsNot DBNull.Value) Then
                        .VlOutrosDebitos2 = CDec(oDbDataReader("Vl_OutrosDebitos2"))
                    Else
                        .VlOutrosDebitos2 = 0D
                    End If

                    If (oDbDataReader("Vl_OutrosCreditos") IsNot DBNull.Value) Then
                        .VlOutrosCreditos = CDec(oDbDataReader("Vl_OutrosCreditos"))
                    Else
                        .VlOutrosCreditos = 0D
                    End If

                    If (oDbDataReader("Vl_OutrosCreditos2") IsNot DBNull.Value) Then
                        .VlOutrosCreditos2 = CDec(oDbDataReader("Vl_OutrosCreditos2"))
                    Else
                        .VlOutrosCreditos2 = 0D
                    End If

                    If (oDbDataReader("Vl_Suprimento") IsNot DBNull.Value) Then
                        .VlSuprimento = CDec(oDbDataReader("Vl_Suprimento"))
                    Else
                        .VlSuprimento = 0D
                    End If

                    If (oDbDataReader("Vl_Suprimento2") IsNot DBNull.Value) Then
                        .VlSuprimento2 = CDec(oDbDataReader("Vl_Suprimento2"))
                    Else
                        .VlSuprimento2 = 0D
                    End If

                End With

                ' Each row's object is added only after all twenty values are set, so a conversion
                ' error partway through a row leaves that row out of the list.
                oListTotalizacaoCaixaVO.Add(oTotalizacaoCaixaVO)

            End While

        Catch oExcecao As Exception

            ' The exception goes back to the caller. The Finally block still runs first and closes
            ' the reader.
            Throw oExcecao

        Finally

            ' The Nothing check covers the case where the DAL call itself threw before the reader
            ' was assigned.
            If (oDbDataReader IsNot Nothing) Then
                oDbDataReader.Close()
            End If

        End Try

        Return oListTotalizacaoCaixaVO

    End Function

    ''' <summary>
    ''' Despite the Boolean-sounding name, returns the user code and receipt number of each receipt
    ''' the DAL reports. An empty list means the query returned no rows.
    ''' </summary>
    Private Function _existeRecebimentoSemCupomOuNotaSaida(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As List(Of RecebimentoCaixaVO)

        Dim oCaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL()
        Dim oDbDataReader As System.Data.Common.DbDataReader = Nothing
        Dim oListRecebimentoCaixaVO As New List(Of RecebimentoCaixaVO)

        Try

            oDbDataReader = oCaixaDAL._existeRecebimentoSemCupomOuNotaSaida(BDados, CdPessoaUsuaria, CdCaixa)

            While oDbDataReader.Read()

                Dim oRecebimentoCaixaVO As New RecebimentoCaixaVO

                With oRecebimentoCaixaVO

                    ' A NULL key becomes 0, so an entry with CdPessoaUsuaria or NoRecebimento of 0
                    ' marks a row where that column was NULL.
                    If (oDbDataReader("Cd_PessoaUsuaria") IsNot DBNull.Value) Then
                        .CdPessoaUsuaria = CInt(oDbDataReader("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If (oDbDataReader("No_Recebimento") IsNot DBNull.Value) Then
                        .NoRecebimento = CInt(oDbDataReader("No_Recebimento"))
                    Else
                        .NoRecebimento = 0
                    End If

                End With

                oListRecebimentoCaixaVO.Add(oRecebimentoCaixaVO)

            End While

        Catch oExcecao As Exception

            Throw oExcecao

        Finally

            If (oDbDataReader IsNot Nothing) Then
                oDbDataReader.Close()
            End If

        End Try

        Return oListRecebimentoCaixaVO

    End Function

    ''' <summary>
    ''' Loads the rows of the type-1 cash summary. All the totals and flags are computed by the
    ''' caller and passed to the DAL unchanged.
    ''' </summary>
    Private Function _gerarDadosParaResumoDeCaixaTipo1(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal VlSobraSangria As Decimal, ByVal VlFaltaSangria As Decimal, ByVal VlOutrosCreditos As Decimal, ByVal VlOutrosDebitos As Decimal, ByVal VlTotCreditos As Decimal, ByVal VlTotDebitos As Decimal, ByVal IcSeraImpressoEmECF As Boolean, ByVal IcDetalharSuprimentos As Boolean) As List(Of ResumoDeCaixaTipoVO)

        Dim oCaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL()
        Dim oDbDataReader As System.Data.Common.DbDataReader = Nothing
        Dim oListaVO As New List(Of ResumoDeCaixaTipoVO)

        Try

            ' IcSeraImpressoEmECF and IcDetalharSuprimentos go only to the DAL. This method does
            ' not use them when mapping rows.
            oDbDataReader = oCaixaDAL._gerarDadosParaResumoDeCaixaTipo1(BDados, CdPessoaUsuaria, CdCaixa, VlSobraSangria, VlFaltaSangria, VlOutrosCreditos, VlOutrosDebitos, VlTotCreditos, VlTotDebitos, IcSeraImpressoEmECF, IcDetalharSuprimentos)

            While oDbDataReader.Read()

                Dim oVO As New ResumoDeCaixaTipoVO

                With oVO

                    ' Text columns fall back to String.Empty and numeric columns to 0 or 0D, so
                    ' the returned objects never hold DBNull.
                    If (oDbDataReader("Label1") IsNot DBNull.Value) Then
                        .Label1 = CStr(oDbDataReader("Label1"))
                    Else
                        .Label1 = String.Empty
                    End If

                    If (oDbDataReader("Label2") IsNot DBNull.Value) Then
                        .Label2 = CStr(oDbDataReader("Label2"))
                    Else
                        .Label2 = String.Empty
                    End If

                    If (oDbDataReader("Label3") IsNot DBNull.Value) Then
                        .Label3 = CStr(oDbDataReader("Label3"))
                    Else
                        .Label3 = String.Empty
                    End If

                    If (oDbDataReader("Label4") IsNot DBNull.Value) Then
                        .Label4 = CStr(oDbDataReader("Label4"))
                    Else
                        .Label4 = String.Empty
                    End If

                    If (oDbDataReader("Cd_Grupo") IsNot DBNull.Value) Then
                        .CdGrupo = CInt(oDbDataReader("Cd_Grupo"))
                    Else
                        .CdGrupo = 0
                    End If

                    If (oDbDataReader("Nm_Grupo") IsNot DBNull.Value) Then
                        .NmGrupo = CStr(oDbDataReader("Nm_Grupo"))
                    Else
                        .NmGrupo = String.Empty
                    End If

                    If (oDbDataReader("Cd_Item") IsNot DBNull.Value) Then
                        .CdItem = CInt(oDbDataReader("Cd_Item"))
                    Else
                        .CdItem = 0
                    End If

                    If (oDbDataReader("Nm_Item") IsNot DBNull.Value) Then
                        .NmItem = CStr(oDbDataReader("Nm_Item"))
                    Else
                        .NmItem = String.Empty
                    End If

                    If (oDbDataReader("Valor1") IsNot DBNull.Value) Then
                        .Valor1 = CDec(oDbDataReader("Valor1"))
                    Else
                        .Valor1 = 0D
                    End If

                    If (oDbDataReader("Valor2") IsNot DBNull.Value) Then
                        .Valor2 = CDec(oDbDataReader("Valor2"))
                    Else
                        .Valor2 = 0D
                    End If

                    If (oDbDataReader("Valor3") IsNot DBNull.Value) Then
                        .Valor3 = CDec(oDbDataReader("Valor3"))
                    Else
                        .Valor3 = 0D
                    End If

                End With

                ' Rows are added in the order the reader returns them, so any grouping order comes
                ' from the DAL query.
                oListaVO.Add(oVO)

            End While

        Catch oExcecao As Exception

            Throw oExcecao

        Finally

            If (oDbDataReader IsNot Nothing) Then
                oDbDataReader.Close()
            End If

        End Try

        Return oListaVO

    End Function

    ''' <summary>
    ''' Maps rows exactly as the type-1 method does. The only difference is the DAL procedure it
    ''' calls, so both summary types share ResumoDeCaixaTipoVO.
    ''' </summary>
    Private Function _gerarDadosParaResumoDeCaixaTipo2(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal VlSobraSangria As Decimal, ByVal VlFaltaSangria As Decimal, ByVal VlOutrosCreditos As Decimal, ByVal VlOutrosDebitos As Decimal, ByVal VlTotCreditos As Decimal, ByVal VlTotDebitos As Decimal, ByVal IcSeraImpressoEmECF As Boolean, ByVal IcDetalharSuprimentos As Boolean) As List(Of ResumoDeCaixaTipoVO)

        Dim oCaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL()
        Dim oDbDataReader As System.Data.Common.DbDataReader = Nothing
        Dim oListaVO As New List(Of ResumoDeCaixaTipoVO)

        Try

            ' Same ten parameters as type 1, forwarded in the same order.
            oDbDataReader = oCaixaDAL._gerarDadosParaResumoDeCaixaTipo2(BDados, CdPessoaUsuaria, CdCaixa, VlSobraSangria, VlFaltaSangria, VlOutrosCreditos, VlOutrosDebitos, VlTotCreditos, VlTotDebitos, IcSeraImpressoEmECF, IcDetalharSuprimentos)

            While oDbDataReader.Read()

                Dim oVO As New ResumoDeCaixaTipoVO

                With oVO

                    If (oDbDataReader("Label1") IsNot DBNull.Value) Then
                        .Label1 = CStr(oDbDataReader("Label1"))
                    Else
                        .Label1 = String.Empty
                    End If

                    If (oDbDataReader("Label2") IsNot DBNull.Value) Then
                        .Label2 = CStr(oDbDataReader("Label2"))
                    Else
                        .Label2 = String.Empty
                    End If

                    If (oDbDataReader("Label3") IsNot DBNull.Value) Then
                        .Label3 = CStr(oDbDataReader("Label3"))
                    Else
                        .Label3 = String.Empty
                    End If

                    If (oDbDataReader("Label4") IsNot DBNull.Value) Then
                        .Label4 = CStr(oDbDataReader("Label4"))
                    Else
                        .Label4 = String.Empty
                    End If

                    If (oDbDataReader("Cd_Grupo") IsNot DBNull.Value) Then
                        .CdGrupo = CInt(oDbDataReader("Cd_Grupo"))
                    Else
                        .CdGrupo = 0
                    End If

                    If (oDbDataReader("Nm_Grupo") IsNot DBNull.Value) Then
                        .NmGrupo = CStr(oDbDataReader("Nm_Grupo"))
                    Else
                        .NmGrupo = String.Empty
                    End If

                    If (oDbDataReader("Cd_Item") IsNot DBNull.Value) Then
                        .CdItem = CInt(oDbDataReader("Cd_Item"))
                    Else
                        .CdItem = 0
                    End If

                    If (oDbDataReader("Nm_Item") IsNot DBNull.Value) Then
                        .NmItem = CStr(oDbDataReader("Nm_Item"))
                    Else
                        .NmItem = String.Empty
                    End If

                    If (oDbDataReader("Valor1") IsNot DBNull.Value) Then
                        .Valor1 = CDec(oDbDataReader("Valor1"))
                    Else
                        .Valor1 = 0D
                    End If

                    If (oDbDataReader("Valor2") IsNot DBNull.Value) Then
                        .Valor2 = CDec(oDbDataReader("Valor2"))
                    Else
                        .Valor2 = 0D
                    End If

                    If (oDbDataReader("Valor3") IsNot DBNull.Value) Then
                        .Valor3 = CDec(oDbDataReader("Valor3"))
                    Else
                        .Valor3 = 0D
                    End If

                End With

                ' As in type 1, the list keeps the reader's row order.
                oListaVO.Add(oVO)

            End While

        Catch oExcecao As Exception

            Throw oExcecao

        Finally

            If (oDbDataReader IsNot Nothing) Then
                oDbDataReader.Close()
            End If

        End Try

        Return oListaVO

    End Function

    ''' <summary>
    ''' Returns the DAL's string unchanged; this method adds no formatting.
    ''' </summary>
    Private Function _impedemFechamentoDoCaixaEInicioDeTurno(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As String

        Dim oCaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL()

        Return oCaixaDAL._impedemFechamentoDoCaixaEInicioDeTurno(BDados, CdPessoaUsuaria, CdCaixa)

    End Function

    ''' <summary>
    ''' Forwards a single receipt number to the DAL. This is the only forwarding method here keyed
    ''' by receipt instead of by register.
    ''' </summary>
    Private Sub _atualizarAbastecimentoERecebimentoDoCancelamento(ByVal CdPessoaUsuaria As Integer, ByVal NoRecebimento As Integer)

        Dim oCaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL()

        Call oCaixaDAL._atualizarAbastecimentoERecebimentoDoCancelamento(BDados, CdPessoaUsuaria, NoRecebimento)

    End Sub

    ''' <summary>
    ''' Joins every non-NULL DsResultado into one string, one line each. No rows, or only NULL
    ''' values, give String.Empty.
    ''' </summary>
    Private Function _processoQueImpedemFechamentoDoCaixa(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As String

        Dim oCaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL()
        Dim oDbDataReader As System.Data.Common.DbDataReader = Nothing
        Dim ListMensagem As String = String.Empty

        Try

            oDbDataReader = oCaixaDAL._processoQueImpedemFechamentoDoCaixa(BDados, CdPessoaUsuaria, CdCaixa)

            While oDbDataReader.Read()

                If (oDbDataReader("DsResultado") IsNot DBNull.Value) Then
                    ' Each message is followed by vbCrLf, so rows "A" and "B" give "A" & vbCrLf &
                    ' "B" & vbCrLf, with a trailing line break.
                    ListMensagem &= oDbDataReader("DsResultado") & vbCrLf
                End If

            End While

        Catch oExcecao As Exception
            Throw oExcecao
        Finally
            If (oDbDataReader IsNot Nothing) Then
                oDbDataReader.Close()
            End If
        End Try

        Return ListMensagem

    End Function

    ''' <summary>
    ''' Forwards to the DAL for this register and returns nothing to the caller.
    ''' </summary>
    Private Sub _verificaSeExisteRecebimentoAVincular(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)

        Dim oCaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL()
        Call oCaixaDAL._verificaSeExisteRecebimentoAVincular(BDados, CdPessoaUsuaria, CdCaixa)

    End Sub

    ''' <summary>
    ''' Like the methods that follow, this builds an ICaixaDAL and passes the user and register
    ''' codes. Any result or effect comes from the DAL.
    ''' </summary>
    Private Sub _corrigeDiversosErrosTransacaoTEF(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)

        Dim oCaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL()
        Call oCaixaDAL._corrigeDiversosErrosTransacaoTEF(BDados, CdPessoaUsuaria, CdCaixa)

    End Sub

    ''' <summary>
    ''' Same forwarding pattern as the method above, with the same register-scoped parameters.
    ''' </summary>
    Private Sub _corrigeTransacaoTEFNegadaOuCanceladaComVinculoARecebimento(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)

        Dim oCaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL()
        Call oCaixaDAL._corrigeTransacaoTEFNegadaOuCanceladaComVinculoARecebimento(BDados, CdPessoaUsuaria, CdCaixa)

    End Sub

    ''' <summary>
    ''' Forwards the user and register codes to the DAL and returns nothing.
    ''' </summary>
    Private Sub _corrigeTransacaoTEFPendenteVinculadaARecebimento(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)

        Dim oCaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL()
        Call oCaixaDAL._corrigeTransacaoTEFPendenteVinculadaARecebimento(BDados, CdPessoaUsuaria, CdCaixa)

    End Sub

    ''' <summary>
    ''' Forwards the user and register codes to the DAL and returns nothing.
    ''' </summary>
    Private Sub _corrigeErroAbastecimentoNaoRemanescenteBaixadoComoRemanescente(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)

        Dim oCaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL()
        Call oCaixaDAL._corrigeErroAbastecimentoNaoRemanescenteBaixadoComoRemanescente(BDados, CdPessoaUsuaria, CdCaixa)

    End Sub

    ''' <summary>
    ''' Forwards the user and register codes to the DAL and returns nothing.
    ''' </summary>
    Private Sub _corrigeValorRecebimentoDivergenteValorCartaFrete(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)

        Dim oCaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL()
        Call oCaixaDAL._corrigeValorRecebimentoDivergenteValorCartaFrete(BDados, CdPessoaUsuaria, CdCaixa)

    End Sub

End Class
