' Public entry points for incoming invoice notes of this partial class. Each one opens the shared
' BDados connection, delegates to an underscore helper or to a business object, and closes the
' connection in Finally. Exceptions are rethrown to the caller. Inserting, altering, deleting a
' note and saving a payable run inside a TransactionScope with RequiresNew, so if any step throws,
' everything done in the scope is rolled back. AlterarNotaEntrada is the central flow: it
' recomputes totals, prepares the ICMS apportionment period, saves the note and, for concluded
' notes, validates it and rebuilds management postings and kardex stock.
Imports BriviLio.Valor.Comum

Partial Public Class NotaEntradaBP

#Region "Interface"

    ''' <summary>
    ''' Altera uma Nota com seus itens e ateraçõe no estoque.
    ''' </summary>
    ''' <param name="NotaEntradaBO"></param>
    ''' <remarks></remarks>
    Public Sub AlterarNotaEntrada(NotaEntradaBO As NotaEntradaBO)
        ' Read before the transaction and connection are opened. The day after this closing date
        ' is the start of the kardex recomputation further down. For example, a last closing on
        ' day 10 makes the recomputation start on day 11, so closed days are not touched.
        Dim DtFechamentoGerencial As Date = _fechamentoDiarioBP.ObterDataDoUltimoFechamentoGerencial(NotaEntradaBO.CdPessoaUsuaria)

        Try

            ' RequiresNew keeps this scope from joining any transaction the caller may have. The
            ' connection is opened inside the scope so that its work belongs to it. Nothing is
            ' committed unless tran.Complete() at the end of the block is reached.
            Using tran As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                'Antes de alterar verificar se o total, a base de cálculo, o icms e a base de cálculo do icms ST estão corretos, e se estão então reescrever.
                If NotaEntradaBO.CdTipoNF = Enumerador.TipoNF.NFeEmissaoPropria Then
                    ' Only notes of own-emission NF-e type have their header amounts overwritten
                    ' with values computed from the note's items. Other types keep the amounts as
                    ' they were entered.
                    Dim oValoresCalculados = _calcularValoresNota(NotaEntradaBO.CdPessoaUsuaria, NotaEntradaBO.NoEntrada)

                    ' A computed product total of zero, for example a note with no items yet,
                    ' leaves the header untouched rather than zeroing it.
                    If oValoresCalculados.VlTotProd > 0 Then
                        With NotaEntradaBO
                            .VlBasCalIcms = oValoresCalculados.VlBasCalIcms
                            .VlIcms = oValoresCalculados.VlIcms
                            .VlBasCalIcmsST = oValoresCalculados.VlBaseCalculoIcmsSt
                            .VlIcmsST = oValoresCalculados.VlIcmsST
                            .VlIPI = oValoresCalculados.VlIPI
                            ' The total is products plus IPI plus ICMS ST, rounded to cents. For
                            ' example, products 1000.004, IPI 50 and ICMS ST 30 give 1080.004,
                            ' which is stored as 1080.00. VlTotProd is rounded separately on the
                            ' next line.
                            .VlTotal = Math.Round(oValoresCalculados.VlTotProd + oValoresCalculados.VlIPI + oValoresCalculados.VlIcmsST, 2)
                            .VlTotProd = Math.Round(oValoresCalculados.VlTotProd, 2)
                        End With
                    End If
                End If

                ' Runs on the stored entry identified by user and entry number, before the header
                ' is saved with _alterar further down.
                _conferirLancamentoKardex(NotaEntradaBO.CdPessoaUsuaria, NotaEntradaBO.NoEntrada)

                'Verifica se existe rateio de cte nessa nota procurando os itens na freteCRTC pelo nota entrada.
                '1- Se tiver o icms  da freteCRTC será rateado nesse itens e retornado para o CTE
                '2- Se tiver o IPI do CRTC será absolvido o valor pelo rateio ou deletado o item se tiver absorvido todo o valor total do item
                _rateioFreteCRTC(NotaEntradaBO)

                'Alterar configuração de apuração de icms que será utilizado no kardex
                Dim oApuracaoICMSBO As New ApuracaoICMSBO(BDados)
                ' The DAL is used only to test whether an apportionment row already exists for the
                ' period.
                Dim oApuraDAL As IApuracaoICMSDAL = FabricaDeDados.FabricarApuracaoICMSDAL
                With oApuracaoICMSBO
                    .CdPessoaUsuaria = NotaEntradaBO.CdPessoaUsuaria
                    ' The period comes from the delivery date (DtEntrega), not the emission date.
                    ' A note delivered on day 3 of month 7 maps to NoMes 7 of that year.
                    .NoAno = Year(NotaEntradaBO.DtEntrega)
                    .NoMes = Month(NotaEntradaBO.DtEntrega)
                    ' Loads the period's configuration if there is one. If the existence check
                    ' finds no row for this user, year and month, _incluir creates it before the
                    ' note is saved.
                    ._consultar()

                    If Not oApuraDAL._existe(BDados, .CdPessoaUsuaria, .NoAno, .NoMes) Then
                        ._incluir()
                    End If
                End With

                'Atualizando a entrada
                NotaEntradaBO._alterar()

                Dim oFechamentoDiarioBO As New FecDiarioBO(BDados)

                With oFechamentoDiarioBO
                    .CdPessoaUsuaria = NotaEntradaBO.CdPessoaUsuaria
                    .DtFecDiario = DtFechamentoGerencial.AddDays(1)
                End With

                'Atualizar valor unitário final dos produtos
                _atualizarValorUnitarioFinal(NotaEntradaBO.CdPessoaUsuaria, NotaEntradaBO.NoEntrada)

                ' The checks in this block (unloading, item sequence, CFOP, entry register) run
                ' only for notes marked as concluded. Drafts are saved without them.
                If NotaEntradaBO.IcConcluido Then

                    'Conferir lançamento de descarga na nota de entrada
                    _conferirDescargaComItens(NotaEntradaBO.CdPessoaUsuaria, NotaEntradaBO.NoEntrada)

                    _verificarSequenciaDeItens(NotaEntradaBO.CdPessoaUsuaria, NotaEntradaBO.NoEntrada)

                    ' CFOP verification is skipped when the note is being edited in stock-edition
                    ' mode.
                    If NotaEntradaBO.NoEdicaoObjeto <> Enumerador.TipoEdicao.DeEstoque Then
                        _verificarCFOP(NotaEntradaBO)
                    End If

                    'Validar Registro de entrada que alimentará o fiscal apuração de ICMS
                    _validarRegistroDeEntrada(NotaEntradaBO.CdPessoaUsuaria, NotaEntradaBO.NoEntrada)

                End If

                'Valor de compra não pode ser zeros para não gerar desvalorização no kardex.
                _corrigirDataKardex(NotaEntradaBO)

                If NotaEntradaBO.IcConcluido Then
                    ' Postings are rebuilt only when the company controls assets and liabilities
                    ' in management accounts and the note was issued on or after that control's
                    ' start date. Deleting before inserting keeps a repeated alteration from
                    ' doubling the postings.
                    If Contexto.EmpresaUsuariaBO.IcControlarAtivoPassivoEmContaGerencial AndAlso NotaEntradaBO.DtEmissao >= Contexto.EmpresaUsuariaBO.DtInicioControleAtivoPassivoEmContaGerencial Then
                        'Excluir Lançamento de conta Gerencial
                        _excluirLancamentoContaGerencial(NotaEntradaBO.CdPessoaUsuaria, NotaEntradaBO.NoEntrada)

                        'Incluir lançamento da conta gerencial.
                        _incluirLancamentoContaGerencial(NotaEntradaBO.CdPessoaUsuaria, NotaEntradaBO.NoEntrada)

                        'Validar a soma do lançamento de conta gerencial
                        Dim VlSoma As Decimal = _somarLancamentoContaGerencial(NotaEntradaBO.CdPessoaUsuaria, NotaEntradaBO.NoEntrada)
                        ' Postings and their counterparts must net to exactly zero. For example, a
                        ' debit of 1000.00 against a counterpart of -999.99 leaves 0.01, and the
                        ' exception aborts the whole alteration because tran.Complete() is never
                        ' reached.
                        If VlSoma <> 0 Then
                            Throw New Exception("Erro na soma dos lançamentos das contas gerenciais, soma dos lançamentos e contrapartida deve ser zero, diferença:" & Format(VlSoma, "###,###,##0.00"))
                        End If
                    End If

                End If

                If NotaEntradaBO.IcConcluido Then
                    ' Same condition as the block above, so kardex stock is recomputed only for
                    ' notes whose management postings were rebuilt. Both kardex calls start on the
                    ' day after the last management closing.
                    If Contexto.EmpresaUsuariaBO.IcControlarAtivoPassivoEmContaGerencial AndAlso Date.Parse(CStr(NotaEntradaBO.DtEmissao)) >= Contexto.EmpresaUsuariaBO.DtInicioControleAtivoPassivoEmContaGerencial Then
                        'Atualizar estoque no kardex
                        KardexBP()._atualizaEstoqueKardex(NotaEntradaBO.CdPessoaUsuaria, DtFechamentoGerencial.AddDays(1))

                        'Excluir sem venda kardex
                        KardexBP()._excluirKardexSemVenda(NotaEntradaBO.CdPessoaUsuaria, DtFechamentoGerencial.AddDays(1))
                    End If
                End If


                ' Runs for every alteration, concluded or not, and for every note type. It
                ' receives the type, entry and supplier.
                _atualizarIcmsStNoProduto(NotaEntradaBO.CdPessoaUsuaria, NotaEntradaBO.CdTipoNF, NotaEntradaBO.NoEntrada, NotaEntradaBO.CdFornecedor)


                ' Last statement in the scope. Any exception thrown earlier skips it, and
                ' disposing the scope then rolls back the recalculation, apportionment row, header
                ' update and postings together.
                tran.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the Using block has disposed the scope, on success and on failure alike.
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Inclui uma nota com seus itens e ateraçõe no estoque.
    ''' </summary>
    ''' <param name="NotaEntradaBO"></param>
    ''' <remarks></remarks>
    Public Function IncluirNotaEntrada(ByRef NotaEntradaBO As NotaEntradaBO) As NotaEntradaBO
        ' The parameter is ByRef. The caller's variable is replaced by the object returned from
        ' _incluirEntrada, and that same object is also the function result.
        Try
            Using tran As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                NotaEntradaBO = NotaEntradaBO._incluirEntrada()
                tran.Complete()
            End Using

            ' Returned only after the scope has been completed and disposed. A failure rethrows
            ' instead, so the caller never receives a partially inserted note.
            Return NotaEntradaBO

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Exclui um entrada 
    ''' </summary>
    ''' <param name="NotaEntradaBO"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ExcluirNotaEntrada(ByRef NotaEntradaBO As NotaEntradaBO) As Boolean
        ' Dependent records are removed before the note header: management postings, items,
        ' unloading, then payables, and the entry itself last. All of this happens in one scope,
        ' so a failure anywhere leaves every record in place.
        Try
            Using tran As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ' Postings are deleted through LanContaGerencialBP here, whereas
                ' AlterarNotaEntrada uses this class's own _excluirLancamentoContaGerencial.
                LanContaGerencialBP()._excluirLancamentoContaGerencial(NotaEntradaBO.CdPessoaUsuaria, NotaEntradaBO.NoEntrada)

                'Excluindo Item da Nota
                _excluirItemNotaEntrada(NotaEntradaBO.CdPessoaUsuaria, NotaEntradaBO.NoEntrada)

                'Excluindo Descarga
                _excluirDescarga(NotaEntradaBO.CdPessoaUsuaria, NotaEntradaBO.NoEntrada)

                'Excluindo contas a pagar
                _excluirContaAPagarDeNotaEntrada(NotaEntradaBO.CdPessoaUsuaria, NotaEntradaBO.CdFornecedor, NotaEntradaBO.NoNota)

                'Excluindo Entrada
                NotaEntradaBO._excluir()

                tran.Complete()
            End Using

            ' Success is reported only as True. Failures surface as exceptions, so callers never
            ' see False.
            Return True
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Localiza todas as entradas de combustivel do periodo informado
    ''' </summary>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="DtFechamento"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function TodasEntradasDeCombustivelForamConcluidas(CdPessoaUsuaria As Integer, DtFechamento As Date) As List(Of NotaEntradaBO)
        ' Returns the fuel entries that the DAL query selects for the user and closing date,
        ' mapped to NotaEntradaBO. VerificarTodasEntradasDeCombustivelForamConcluidas reports each
        ' returned note as not concluded.
        Dim NotaEntradaDAL As INotaEntradaDAL = FabricaDeDados.FabricarNotaEntradaDAL
        Dim dr As Data.Common.DbDataReader = Nothing
        Dim List As New List(Of NotaEntradaBO)

        Try
            BDados.AbrirConexao()

            dr = NotaEntradaDAL._todasEntradasDeCombustivelForamConcluidas(BDados, CdPessoaUsuaria, DtFechamento)

            ' Each row becomes a new NotaEntradaBO bound to the same BDados. Every NULL column is
            ' mapped to a default (empty string, 0, Date.MinValue or False), so callers cannot
            ' tell a NULL from a real zero or empty value.
            Do While dr.Read
                Dim NotaEntradaBO As New NotaEntradaBO(BDados)
                With NotaEntradaBO
                    If dr("Cd_Cfop") IsNot DBNull.Value Then .CdCfop = CType(dr("Cd_Cfop"), String) Else .CdCfop = String.Empty
                    If dr("Cd_ForFrete") IsNot DBNull.Value Then .CdForFrete = CType(dr("Cd_ForFrete"), Integer) Else .CdForFrete = 0
                    If dr("Cd_Fornecedor") IsNot DBNull.Value Then .CdFornecedor = CType(dr("Cd_Fornecedor"), Integer) Else .CdFornecedor = 0
                    If dr("Cd_Operacao") IsNot DBNull.Value Then .CdOperacao = CType(dr("Cd_Operacao"), Byte) Else .CdOperacao = 0
                    If dr("Ds_Operacao") IsNot DBNull.Value Then .DsOperacao = CType(dr("Ds_Operacao"), String) Else .DsOperacao = String.Empty
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = 0
                    If dr("Cd_TipoNF") IsNot DBNull.Value Then .CdTipoNF = CType(dr("Cd_TipoNF"), Byte) Else .CdTipoNF = 0
                    If dr("Cd_Veiculo1") IsNot DBNull.Value Then .CdVeiculo1 = CType(dr("Cd_Veiculo1"), String) Else .CdVeiculo1 = String.Empty
                    If dr("Cd_Veiculo2") IsNot DBNull.Value Then .CdVeiculo2 = CType(dr("Cd_Veiculo2"), String) Else .CdVeiculo2 = String.Empty
                    If dr("Ds_ChaveNfe") IsNot DBNull.Value Then .DsChaveNfe = CType(dr("Ds_ChaveNfe"), String) Else .DsChaveNfe = String.Empty
                    If dr("Ds_Serie") IsNot DBNull.Value Then .DsSerie = CType(dr("Ds_Serie"), String) Else .DsSerie = String.Empty
                    If dr("Dt_Emissao") IsNot DBNull.Value Then .DtEmissao = CType(dr("Dt_Emissao"), Date) Else .DtEmissao = Date.MinValue
                    If dr("Dt_Entrega") IsNot DBNull.Value Then .DtEntrega = CType(dr("Dt_Entrega"), Date) Else .DtEntrega = Date.MinValue
                    If dr("Dt_Saida") IsNot DBNull.Value Then .DtSaida = CType(dr("Dt_Saida"), Date) Else .DtSaida = Date.MinValue
                    If dr("Ic_Concluido") IsNot DBNull.Value Then .IcConcluido = CType(dr("Ic_Concluido"), Boolean) Else .IcConcluido = False
                    If dr("Ic_NotaAvulsa") IsNot DBNull.Value Then .IcNotaAvulsa = CType(dr("Ic_NotaAvulsa"), Boolean) Else .IcNotaAvulsa = False
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean) Else .IcSincronizado = False
                    If dr("No_ConhFrete") IsNot DBNull.Value Then .NoConhFrete = CType(dr("No_ConhFrete"), String) Else .NoConhFrete = String.Empty
                    If dr("No_Despesa") IsNot DBNull.Value Then .NoDespesa = CType(dr("No_Despesa"), Integer) Else .NoDespesa = 0
                    If dr("No_Entrada") IsNot DBNull.Value Then .NoEntrada = CType(dr("No_Entrada"), Integer) Else .NoEntrada = 0
                    If dr("No_Nota") IsNot DBNull.Value Then .NoNota = CType(dr("No_Nota"), Integer) Else .NoNota = 0
                    If dr("No_TipoEntrada") IsNot DBNull.Value Then .NoTipoEntrada = CType(dr("No_TipoEntrada"), Byte) Else .NoTipoEntrada = 0
                    If dr("No_TipoFrete") IsNot DBNull.Value Then .NoTipoFrete = CType(dr("No_TipoFrete"), Byte) Else .NoTipoFrete = 0
                    If dr("Vl_AcrescimoGeral") IsNot DBNull.Value Then .VlAcrescimoGeral = CType(dr("Vl_AcrescimoGeral"), Decimal) Else .VlAcrescimoGeral = 0
                    If dr("Vl_BasCalIcms") IsNot DBNull.Value Then .VlBasCalIcms = CType(dr("Vl_BasCalIcms"), Decimal) Else .VlBasCalIcms = 0
                    If dr("Vl_BasCalIcmsST") IsNot DBNull.Value Then .VlBasCalIcmsST = CType(dr("Vl_BasCalIcmsST"), Decimal) Else .VlBasCalIcmsST = 0
                    If dr("Vl_BCCofins") IsNot DBNull.Value Then .VlBCCofins = CType(dr("Vl_BCCofins"), Decimal) Else .VlBCCofins = 0
                    If dr("Vl_BCPis") IsNot DBNull.Value Then .VlBCPis = CType(dr("Vl_BCPis"), Decimal) Else .VlBCPis = 0
                    If dr("Vl_DescontoGeral") IsNot DBNull.Value Then .VlDescontoGeral = CType(dr("Vl_DescontoGeral"), Decimal) Else .VlDescontoGeral = 0
                    If dr("Vl_Frete") IsNot DBNull.Value Then .VlFrete = CType(dr("Vl_Frete"), Decimal) Else .VlFrete = 0
                    If dr("Vl_FreteCTRC") IsNot DBNull.Value Then .VlFreteCTRC = CType(dr("Vl_FreteCTRC"), Decimal) Else .VlFreteCTRC = 0
                    If dr("Vl_Icms") IsNot DBNull.Value Then .VlIcms = CType(dr("Vl_Icms"), Decimal) Else .VlIcms = 0
                    If dr("Vl_IcmsST") IsNot DBNull.Value Then .VlIcmsST = CType(dr("Vl_IcmsST"), Decimal) Else .VlIcmsST = 0
                    If dr("Vl_IPI") IsNot DBNull.Value Then .VlIPI = CType(dr("Vl_IPI"), Decimal) Else .VlIPI = 0
                    If dr("Vl_OutrasDespesas") IsNot DBNull.Value Then .VlOutrasDespesas = CType(dr("Vl_OutrasDespesas"), Decimal) Else .VlOutrasDespesas = 0
                    If dr("Vl_Seguro") IsNot DBNull.Value Then .VlSeguro = CType(dr("Vl_Seguro"), Decimal) Else .VlSeguro = 0
                    If dr("Vl_Total") IsNot DBNull.Value Then .VlTotal = CType(dr("Vl_Total"), Decimal) Else .VlTotal = 0
                    If dr("Vl_TotProd") IsNot DBNull.Value Then .VlTotProd = CType(dr("Vl_TotProd"), Decimal) Else .VlTotProd = 0
                    If dr("Nm_Fornecedor") IsNot DBNull.Value Then .NmFornecedor = CType(dr("Nm_Fornecedor"), String) Else .NmFornecedor = String.Empty
                    If dr("Ds_ChaveNfeOrigem") IsNot DBNull.Value Then .DsChaveNfeOrigem = CType(dr("Ds_ChaveNfeOrigem"), String) Else .DsChaveNfeOrigem = String.Empty
                    If dr("Ds_MotivoRejeicao") IsNot DBNull.Value Then .DsMotivoRejeicao = CType(dr("Ds_MotivoRejeicao"), String) Else .DsMotivoRejeicao = String.Empty
                    If dr("Ds_ProtocoloCancelamento") IsNot DBNull.Value Then .DsProtocoloCancelamento = CType(dr("Ds_ProtocoloCancelamento"), String) Else .DsProtocoloCancelamento = String.Empty
                    If dr("Ds_ProtocoloNfe") IsNot DBNull.Value Then .DsProtocoloNfe = CType(dr("Ds_ProtocoloNfe"), String) Else .DsProtocoloNfe = String.Empty
                    If dr("Ic_Cancelada") IsNot DBNull.Value Then .IcCancelada = CType(dr("Ic_Cancelada"), Boolean) Else .IcCancelada = False
                    If dr("Nm_Observacao") IsNot DBNull.Value Then .NmObservacao = CType(dr("Nm_Observacao"), String) Else .NmObservacao = String.Empty
                    If dr("No_StatusNFe") IsNot DBNull.Value Then .NoStatusNFe = CType(dr("No_StatusNFe"), Integer) Else .NoStatusNFe = 0
                    If dr("Vl_FCP") IsNot DBNull.Value Then .VlFCP = CType(dr("Vl_FCP"), Decimal) Else .VlFCP = 0
                    If dr("Vl_FCPST") IsNot DBNull.Value Then .VlFCPST = CType(dr("Vl_FCPST"), Decimal) Else .VlFCPST = 0
                    If dr("Vl_FCPSTRet") IsNot DBNull.Value Then .VlFCPSTRet = CType(dr("Vl_FCPSTRet"), Decimal) Else .VlFCPSTRet = 0
                    If dr("Nm_Transportador") IsNot DBNull.Value Then .NmTransportador = CType(dr("Nm_Transportador"), String) Else .NmTransportador = String.Empty
                    If dr("Ds_MesAnoReferencia") IsNot DBNull.Value Then .DsMesAnoReferencia = CType(dr("Ds_MesAnoReferencia"), String) Else .DsMesAnoReferencia = String.Empty
                End With

                List.Add(NotaEntradaBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()

            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try

        ' With no matching rows, the result is an empty list, never Nothing.
        Return List
    End Function

    ''' <summary>
    ''' Verifica se todas as notas de combustivel foram salvas no periodo informado ou se alguma está travada.
    ''' </summary>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="DtFechamento"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function VerificarTodasEntradasDeCombustivelForamConcluidas(CdPessoaUsuaria As Integer, DtFechamento As Date, ByRef DsResultado As String) As Boolean
        Dim List As New List(Of NotaEntradaBO)

        Try
            BDados.AbrirConexao()

            ' The inner call opens and closes the same BDados connection in its own Finally. The
            ' list is fully read into memory before it returns.
            List = TodasEntradasDeCombustivelForamConcluidas(CdPessoaUsuaria, DtFechamento)

            ' An empty list means every fuel entry for the period is concluded. DsResultado is
            ' left unchanged in that case.
            If List.Count = 0 Then
                Return True
            End If

            ' DsResultado is ByRef and accumulates: any text the caller already passed in is kept,
            ' and each note is appended after a vbCr. For example, two pending notes with an empty
            ' input produce two "não foi concluída;" sentences separated by one vbCr.
            For Each vVo In List
                If DsResultado <> "" Then
                    DsResultado += vbCr
                End If
                ' Format with an empty pattern writes the numbers in general form, without
                ' thousand separators.
                DsResultado += "A nota fiscal de entrada número:" & Format(vVo.NoNota, "") & ", fornecedor:" & Format(vVo.CdFornecedor, "") & " não foi concluída; "
                ' Assigning to the function name sets the return value to False while the loop
                ' continues, so every pending note is listed before the function returns False.
                VerificarTodasEntradasDeCombustivelForamConcluidas = False
            Next

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Salva o item de nota de entrada
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SalvarItemNotaEntradaObjeto(ItemNotaEntradaBO As ItemNotaEntradaBO) As ItemNotaEntradaBO
        Try
            BDados.AbrirConexao()

            ' Returning from inside Try still runs Finally, so the connection closes after the
            ' helper has produced its result. Unlike the note methods, this call opens no
            ' TransactionScope.
            Return _salvarItemNotaEntradaObjeto(ItemNotaEntradaBO)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Exclui itens da nota de entrada e ajusta o estoque
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Sub ExcluirItemNotaEntrada(CdPessoaUsuaria As Integer, NoEntrada As Integer, NoItem As Integer)
        Try
            BDados.AbrirConexao()

            ' Removes the single item identified by NoItem. The two-argument overload below passes
            ' only the user and entry.
            _excluirItemNotaEntrada(CdPessoaUsuaria, NoEntrada, NoItem)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Exclui itens da nota de entrada e ajusta o estoque
    ''' </summary>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="NoEntrada"></param>
    ''' <remarks></remarks>
    Public Sub ExcluirItemNotaEntrada(CdPessoaUsuaria As Integer, NoEntrada As Integer)
        Try
            BDados.AbrirConexao()

            ' Calls the helper overload without an item number, the same one ExcluirNotaEntrada
            ' uses before deleting the note.
            _excluirItemNotaEntrada(CdPessoaUsuaria, NoEntrada)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Consulta item(ns) da nota
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ConsultarItemNotaEntrada(CdPessoaUsuaria As Integer, NoEntrada As Integer) As List(Of ItemNotaEntradaBO)
        Try
            BDados.AbrirConexao()

            ' The list is built by the helper while the connection is open and returned after
            ' Finally has closed it.
            Return _consultarItemNotaEntrada(CdPessoaUsuaria, NoEntrada)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Obtém um item da nota.
    ''' </summary>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="NoEntrada"></param>
    ''' <param name="NoItem"></param> 
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ObterItemNotaEntrada(CdPessoaUsuaria As Integer, NoEntrada As Integer,
                                         NoItem As Integer) As ItemNotaEntradaBO
        Try
            BDados.AbrirConexao()

            ' Item lookup by user, entry and item number. Whatever the helper returns for a
            ' missing item is passed through unchanged.
            Return _obterItemNotaEntrada(CdPessoaUsuaria, NoEntrada, NoItem)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Salva ou altera a conta a pagar
    ''' </summary>
    ''' <param name="ContaAPagarDeNotaEntradaBO"></param>
    ''' <remarks></remarks>
    Public Function SalvarContaAPagarDeNotaEntrada(ContaAPagarDeNotaEntradaBO As ContaAPagarDeNotaEntradaBO) As ContaAPagarDeNotaEntradaBO
        Try
            ' Here the connection is opened before the scope is created, the reverse of
            ' AlterarNotaEntrada and IncluirNotaEntrada.
            BDados.AbrirConexao()

            Using tran As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                ' The parameter is reassigned with the helper's result, so the value returned
                ' below is the object produced by _salvarContaAPagarDeNotaEntrada, not necessarily
                ' the one passed in.
                ContaAPagarDeNotaEntradaBO = _salvarContaAPagarDeNotaEntrada(ContaAPagarDeNotaEntradaBO)

                tran.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

        ' Reached only when no exception was thrown. On failure the catch rethrows, so this line
        ' is skipped.
        Return ContaAPagarDeNotaEntradaBO
    End Function

    ''' <summary>
    ''' Exclui uma contaAPagarDeNotaEntrada para cada parcela se no int
    ''' NoContasAPagar igual a 0
    ''' </summary>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="CdFornecedor"></param>
    ''' <param name="NoNota"></param>
    ''' <remarks></remarks>
    Public Sub ExcluirContaAPagarDeNotaEntrada(CdPessoaUsuaria As Integer, CdFornecedor As Integer,
                                               CdTipoNF As Byte, NoContasAPagar As Integer, NoNota As Integer)
        Try
            BDados.AbrirConexao()

            ' The five-argument form passes the note type and the installment number to the
            ' helper. The three-argument overload below passes only user, supplier and note
            ' number.
            _excluirContaAPagarDeNotaEntrada(CdPessoaUsuaria, CdFornecedor, CdTipoNF, NoContasAPagar, NoNota)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao
        End Try
    End Sub

    ''' <summary>
    ''' Exclui as contas a pagar da nota de entrada
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Sub ExcluirContaAPagarDeNotaEntrada(CdPessoaUsuaria As Integer, CdFornecedor As Integer,
                                               NoNota As Integer)
        Try
            BDados.AbrirConexao()

            ' Same key as the payable deletion inside ExcluirNotaEntrada: user, supplier and note
            ' number. It runs without a TransactionScope.
            _excluirContaAPagarDeNotaEntrada(CdPessoaUsuaria, CdFornecedor, NoNota)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao
        End Try
    End Sub

    ''' <summary>
    ''' Consulta as contas a pagar de notas de entrada 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ConsultarContaAPagarDeNotaEntrada(CdPessoaUsuaria As Integer, CdFornecedor As Integer, NoNota As Integer) As List(Of ContaAPagarDeNotaEntradaBO)
        Try
            BDados.AbrirConexao()

            ' Payables are looked up by user, supplier and note number, matching the keys used for
            ' deletion.
            Return _consultarContaAPagarDeNotaEntrada(CdPessoaUsuaria, CdFornecedor, NoNota)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Obtem uma parcela a pagar de nota fiscal
    ''' </summary>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="CdFornecedor"></param>
    ''' <param name="CdTipoNF"></param>
    ''' <param name="NoContasAPagar"></param>
    ''' <param name="NoNota"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ObterContaAPagarDeNotaEntrada(CdPessoaUsuaria As Integer, CdFornecedor As Integer, CdTipoNF As Byte,
                                                  NoContasAPagar As Integer, NoNota As Integer) As ContaAPagarDeNotaEntradaBO
        Try
            BDados.AbrirConexao()

            ' One installment is identified by five values: user, supplier, note type, installment
            ' number and note number.
            Return _obterContaAPagarDeNotaEntrada(CdPessoaUsuaria, CdFornecedor, CdTipoNF, NoContasAPagar, NoNota)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Salva registro de entrada em impostos
    ''' </summary>
    ''' <param name="RegistroDeEntradaICMSBO"></param>
    ''' <remarks></remarks>
    Public Function SalvarRegistroDeEntradaICMS(RegistroDeEntradaICMSBO As RegistroDeEntradaICMSBO) As RegistroDeEntradaICMSBO
        Try
            BDados.AbrirConexao()

            ' Thin wrapper with no TransactionScope. The entry register is saved by the helper,
            ' and its result is returned as is.
            Return _salvarRegistroDeEntradaICMS(RegistroDeEntradaICMSBO)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

#End Region

End Class
