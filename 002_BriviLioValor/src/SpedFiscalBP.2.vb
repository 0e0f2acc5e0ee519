' Builds the SPED Fiscal text file. One public generator runs a fixed 45-step sequence, and each
' step appends pipe-delimited lines to one shared StringBuilder. The finished text goes to the
' caller's stream in a single write at the end. State shared across the steps includes the
' per-block and per-record counters (zeroed by LimparQtRegistros and incremented by the generators
' shown here), NoLeiaute (set by the 0000 step and read by later steps) and the Cancelamento flag
' (set through CancelaExportacao and checked before each step). A database connection is opened
' before the sequence and closed in Finally whatever the outcome.
Option Explicit On
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador
Imports System.IO
Imports System.Text

Partial Public Class SpedFiscalBP

    ''' <summary>
    ''' Gera o arquivo texto para o SPED FISCAL.
    ''' </summary>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="DtInicio">Data de início</param>
    ''' <param name="DtFinal">Data final</param>
    ''' <param name="DsPerfil">Deve ser informado A ou B</param>
    ''' <param name="IcRetificacao">Informar True para retificação do arquivo</param>
    ''' <param name="IcGerarRegistroC170">Indica se deverá ser gerado os detalhes de item das notas fiscais C100 (registro C170)</param>
    ''' <param name="DtUltimoInventarioEstoque">Data de referência do último inventário. informar o ultimo dia do ano anterior, por exemplo para o ano de 2012, informar a data 31/12/2011</param>
    ''' <param name="DtInventarioApuracaoST">Data de referência do último inventário da apuração ST. informar o ultimo dia do ano anterior, por exemplo para o ano de 2012, informar a data 31/12/2011</param>
    ''' <param name="ArquivoStream">Deve ser informado um objeto Stream para geração do arquivo SPED FISCAL</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Observação:
    ''' Deve ter o perfil "A" para dados de terceiros
    ''' Deve ter o perfil B para os dados da industria
    ''' </remarks>
    Public Function _gerarArquivoSpedFiscal(ByRef CdPessoaUsuaria As Integer, DtInicio As Date, DtFinal As Date, DsPerfil As String, IcRetificacao As Boolean, IcGerarRegistroC170 As Boolean, DtUltimoInventarioEstoque As Date?, DtInventarioApuracaoST As Date?, ArquivoStream As IO.Stream) As Boolean
        Dim PessoaEmitenteBO As PessoaBO
        Dim ObjPessoaBP As PessoaBP
        Dim ConteudoArquivoStringBuilder As New StringBuilder
        ' Starts at zero and gets its value only when _geraRegistro0000 runs in step 1, through
        ' its ByRef parameter. Steps 11, 12, 14, 35, 36 and 43 read it, so step 1 must stay first.
        Dim NoLeiaute As Int32
        Dim TotalRegistros As Integer
        Dim IcGerarRegistrosBlocoE As Boolean
        Dim CdOpcaoTributacao As Enumerador.NoOpcaoTributacaoReceitaFederal
        Dim IcExisteLancamentoComConsumoFaturamento As Boolean
        Dim IcExisteLancamentoComConsumoProducao As Boolean
        Dim IcExisteLancamentoDeCobertura As Boolean

        ' Fixed to the fiscal type for every run. It is passed to the 0150, 0190, 0450 and C100
        ' generators.
        Dim TipoSped As Enumerador.tipoSped = Enumerador.tipoSped.fiscal
        ' Runs before the Try, so counters left over from an earlier run in the same instance are
        ' zeroed before any record is counted again.
        LimparQtRegistros()
        Try
            ' Every generator below runs while this connection is open. The Finally block closes
            ' it on success, on cancel and on any exception.
            BDados.AbrirConexao()
            ' The emitting company is required by steps 1, 3, 26 and 26's E200 call. When it is
            ' missing, the run stops before any record is built.
            PessoaEmitenteBO = Contexto.EmpresaUsuariaBO._obterPessoa(False)

            If (PessoaEmitenteBO Is Nothing) Then
                Throw New Exception("Não foi possivel obter a Pessoa EmpresaUsuaria através da EmpresaUsuaria na _geração do registro")
            End If

            ObjPessoaBP = _PessoaBP()

            ' The accountant is looked up by the supplier code stored on the user company. The
            ' accounting office comes next from a second code. Either one being absent aborts the
            ' run, because step 4 needs both.
            Dim PessoaContadorBO As PessoaBO = ObjPessoaBP._obter(Contexto.EmpresaUsuariaBO.CdFornecedorContador)
            If (PessoaContadorBO Is Nothing) Then
                Throw New Exception("Não foi possivel obter a Pessoa contador através da EmpresaUsuaria na _geração do registro")
            End If

            ObjPessoaBP = _PessoaBP()

            Dim PessoaContabilidadeBO As PessoaBO = ObjPessoaBP._obter(Contexto.EmpresaUsuariaBO.CdFornecedorEscritorioContabilidade)
            If (PessoaContabilidadeBO Is Nothing) Then
                Throw New Exception("Não foi possivel obter a Pessoa Contabilidade através da EmpresaUsuaria na _geração do registro")
            End If

            ' The value 45 must match the highest Case below. It must also match the literal total
            ' passed in every AndamentoRegistro event, so adding a step means updating all of
            ' them.
            TotalRegistros = 45
            ' The loop counter only fixes order: each Case number is the position of its records
            ' in the file. Opening and closing records of a block must keep their relative order.
            For CdRegistro = 1 To TotalRegistros

                ' The flag is only read here. A cancel made between steps stops the loop
                ' before the next record.
                If (Me.Cancelamento) Then
                    Exit For
                End If

                Select Case CdRegistro
                    Case 1
                        ' The progress event is raised before its generator runs. Steps 31, 36, 37
                        ' and 38 raise it only under their conditions, and step 31 may raise it up
                        ' to four times. Listeners can therefore see gaps or repeated step
                        ' numbers.
                        RaiseEvent AndamentoRegistro(1, 45, "Incluindo registro 0000")
                        ' The only step that sets NoLeiaute, which is passed by reference.
                        _geraRegistro0000(ConteudoArquivoStringBuilder, DtInicio, DtFinal, DsPerfil, NoLeiaute, IcRetificacao, PessoaEmitenteBO)
                    Case 2
                        RaiseEvent AndamentoRegistro(2, 45, "Incluindo registro 0001")
                        _geraRegistro0001(ConteudoArquivoStringBuilder)
                    Case 3
                        RaiseEvent AndamentoRegistro(3, 45, "Incluindo registro 0005")
                        _geraRegistro0005(ConteudoArquivoStringBuilder, DtFinal, PessoaEmitenteBO)
                    Case 4
                        RaiseEvent AndamentoRegistro(4, 45, "Incluindo registro 0100: Dados do Contabilista")
                        _geraRegistro0100(ConteudoArquivoStringBuilder, PessoaContadorBO, PessoaContabilidadeBO, DtFinal)
                    Case 5
                        RaiseEvent AndamentoRegistro(5, 45, "Incluindo registro 0150: Cadastro de Participantes ")
                        _geraRegistro0150(ConteudoArquivoStringBuilder, DtInicio, DtFinal, TipoSped)
                    Case 6
                        RaiseEvent AndamentoRegistro(6, 45, "Incluindo registro 0190: Unidade de Medida")
                        _geraRegistro0190(ConteudoArquivoStringBuilder, DtInicio, DtFinal, DtUltimoInventarioEstoque, DtInventarioApuracaoST, TipoSped)
                    Case 7
                        RaiseEvent AndamentoRegistro(7, 45, "Incluindo registro 0200: Identificação de item (produtos e servicos)")
                        ' Consolidated stock is prepared for each inventory date that has a value:
                        ' the ST date first, then the stock inventory date. This happens before
                        ' the 0200 items are generated. When neither date is given, nothing is
                        ' prepared.
                        If DtInventarioApuracaoST.HasValue Then
                            Me._PreparaEstoqueConsolidado(DtInventarioApuracaoST, True, False)
                        End If
                        If DtUltimoInventarioEstoque.HasValue Then
                            Me._PreparaEstoqueConsolidado(DtUltimoInventarioEstoque, True, False)
                        End If

                        _geraRegistro0200(ConteudoArquivoStringBuilder, DtInicio, DtFinal, DtUltimoInventarioEstoque, DtInventarioApuracaoST)
                    Case 8
                        RaiseEvent AndamentoRegistro(8, 45, "Incluindo registro 0450: Cadastro de informações complementares")
                        _geraRegistro0450(ConteudoArquivoStringBuilder, DtInicio, DtFinal, TipoSped, CdOpcaoTributacao, IcExisteLancamentoComConsumoFaturamento, IcExisteLancamentoComConsumoProducao, IcExisteLancamentoDeCobertura)
                    Case 9
                        RaiseEvent AndamentoRegistro(9, 45, "Incluindo registro 0460: Observação de lançamento fiscal")
                        _geraRegistro0460(ConteudoArquivoStringBuilder, DtInicio, DtFinal)
                    Case 10
                        RaiseEvent AndamentoRegistro(10, 45, "Incluindo registro 0990: Encerramento do bloco 0")
                        _geraRegistro0990(ConteudoArquivoStringBuilder)
                    Case 11
                        RaiseEvent AndamentoRegistro(11, 45, "Incluindo registro B001: Abertura do bloco B")
                        ' NoLeiaute is 13 or more only when DtFinal is on or after 01/01/2019 and
                        ' DtInicio is not before 2012. For earlier periods, block B is left out
                        ' entirely, both opening and closing.
                        If (NoLeiaute >= 13) Then
                            _geraRegistroB001(ConteudoArquivoStringBuilder)
                        End If
                    Case 12
                        RaiseEvent AndamentoRegistro(12, 45, "Incluindo registro B990: Encerramento do bloco B")
                        If (NoLeiaute >= 13) Then
                            _geraRegistroB990(ConteudoArquivoStringBuilder)
                        End If
                    Case 13
                        RaiseEvent AndamentoRegistro(13, 45, "Incluindo registro C001: Abertura do bloco C")
                        _geraRegistroC001(ConteudoArquivoStringBuilder)
                    Case 14
                        RaiseEvent AndamentoRegistro(14, 45, "Incluindo registro C100: Notas Fiscais ")
                        _geraRegistroC100(ConteudoArquivoStringBuilder, IcGerarRegistroC170, NoLeiaute, DtInventarioApuracaoST, DtInicio, DtFinal, TipoSped)
                    Case 15
                        RaiseEvent AndamentoRegistro(15, 45, "Incluindo registro C300: NOTA FISCAL CONSUMIDOR")
                        ' Profile "A" writes no C300 lines, and neither does any value other than
                        ' "A" or "B". Only "B" calls the C300 generator.
                        If (DsPerfil = "A") Then
                        ElseIf (DsPerfil = "B") Then
                            _geraRegistroC300(ConteudoArquivoStringBuilder, DtInicio, DtFinal)
                        End If
                    Case 16
                        RaiseEvent AndamentoRegistro(16, 45, "Incluindo registro C400: Cupons fiscais")
                        ' Unlike C300, the C400 generator receives the profile itself and decides
                        ' inside it.
                        _geraRegistroC400(ConteudoArquivoStringBuilder, DsPerfil, DtInicio, DtFinal)
                    Case 17
                        RaiseEvent AndamentoRegistro(17, 45, "Incluindo registro C500: REGISTRO NOTA FISCAL ENERGIA, ÁGUA E GÁS")
                        _geraRegistroC500(ConteudoArquivoStringBuilder, DtInicio, DtFinal)
                    Case 18
                        RaiseEvent AndamentoRegistro(18, 45, "Incluindo registro C990: ENCERRAMENTO DO BLOCO C")
                        _geraRegistroC990(ConteudoArquivoStringBuilder)
                    Case 19
                        RaiseEvent AndamentoRegistro(19, 45, "Incluindo registro D001: ABERTURA DO BLOCO D")
                        _geraRegistroD001(ConteudoArquivoStringBuilder, DtInicio, DtFinal)
                    Case 20
                        RaiseEvent AndamentoRegistro(20, 45, "Incluindo registro D100: REGISTRO CTRC")
                        _geraRegistroD100(ConteudoArquivoStringBuilder, DtInicio, DtFinal)
                    Case 21
                        RaiseEvent AndamentoRegistro(21, 45, "Incluindo registro D500: REGISTRO NOTA FISCAL SERVIÇO DE COMUNICAÇÃO")
                        _geraRegistroD500(ConteudoArquivoStringBuilder, DtInicio, DtFinal)
                    Case 22
                        RaiseEvent AndamentoRegistro(22, 45, "Incluindo registro D990: ENCERRAMENTO DO BLOCO D")
                        _geraRegistroD990(ConteudoArquivoStringBuilder)
                    Case 23
                        RaiseEvent AndamentoRegistro(23, 45, "Incluindo registro E001: ABERTURA DO BLOCO E")
                        ' Whether an E110 exists for DtInicio decides IcGerarRegistrosBlocoE.
                        ' Steps 24 to 26 read that flag, so this step must run before them. The
                        ' flag is also passed to the E001 generator.
                        If (_existeRegistroE110(DtInicio)) Then
                            IcGerarRegistrosBlocoE = True
                        Else
                            IcGerarRegistrosBlocoE = False
                        End If
                        _geraRegistroE001(ConteudoArquivoStringBuilder, IcGerarRegistrosBlocoE)
                    Case 24
                        RaiseEvent AndamentoRegistro(24, 45, "Incluindo registro E100: ABERTURA DO BLOCO E")
                        If (IcGerarRegistrosBlocoE = True) Then
                            _geraRegistroE100(ConteudoArquivoStringBuilder, DtInicio, DtFinal)
                        End If
                    Case 25
                        RaiseEvent AndamentoRegistro(25, 45, "Incluindo registro E110: APURAÇÃO DO ICMS – OPERAÇÕES PRÓPRIAS.")
                        If (IcGerarRegistrosBlocoE = True) Then
                            _geraRegistroE110(ConteudoArquivoStringBuilder, DtInicio)
                        End If
                    Case 26
                        RaiseEvent AndamentoRegistro(26, 45, "Incluindo registro E110: APURAÇÃO DO ICMS – OPERAÇÕES PRÓPRIAS.")
                        ' E116 depends on the block E flag. E200 and E210 depend only on an ST
                        ' inventory date being given, even when the flag is False.
                        If (IcGerarRegistrosBlocoE = True) Then
                            _geraRegistroE116(ConteudoArquivoStringBuilder, DtInicio, PessoaEmitenteBO)
                        End If
                        If DtInventarioApuracaoST.HasValue Then
                            _geraRegistroE200(ConteudoArquivoStringBuilder, PessoaEmitenteBO, DtInicio, DtFinal)
                            _geraRegistroE210(ConteudoArquivoStringBuilder, DtInicio, DtFinal)
                        End If
                    Case 27
                        RaiseEvent AndamentoRegistro(27, 45, "Incluindo registro E990: ENCERRAMENTO DO BLOCO E")
                        _geraRegistroE990(ConteudoArquivoStringBuilder)
                    Case 28
                        RaiseEvent AndamentoRegistro(28, 45, "Incluindo registro G001: ABERTURA DO BLOCO G")
                        _geraRegistroG001(ConteudoArquivoStringBuilder)
                    Case 29
                        RaiseEvent AndamentoRegistro(29, 45, "Incluindo registro G990: ENCERRAMENTO DO BLOCO G")
                        _geraRegistroG990(ConteudoArquivoStringBuilder)
                    Case 30
                        RaiseEvent AndamentoRegistro(30, 45, "Incluindo registro H001: ABERTURA DO BLOCO H")
                        _geraRegistroH001(ConteudoArquivoStringBuilder, DtUltimoInventarioEstoque, DtInventarioApuracaoST)
                    Case 31
                        ' Each inventory date adds its own H005 and H010 pair, stock first and ST
                        ' second. Both pairs can appear in one file, and none appear when both
                        ' dates are Nothing.
                        If (DtUltimoInventarioEstoque IsNot Nothing) Then
                            RaiseEvent AndamentoRegistro(31, 45, "Incluindo registro H005: INVENTARIO DE ESTOQUE")
                            _geraRegistroH005(ConteudoArquivoStringBuilder, DtUltimoInventarioEstoque)
                            RaiseEvent AndamentoRegistro(31, 45, "Incluindo registro H010: INVENTARIO DE ESTOQUE")
                            _geraRegistroH010(ConteudoArquivoStringBuilder, DtInicio, DtFinal, DtUltimoInventarioEstoque)
                        End If
                        If (DtInventarioApuracaoST IsNot Nothing) Then
                            RaiseEvent AndamentoRegistro(31, 45, "Incluindo registro H005: INVENTARIO APURACAO ST")
                            _geraRegistroH005ApST(ConteudoArquivoStringBuilder, DtInventarioApuracaoST)
                            RaiseEvent AndamentoRegistro(31, 45, "Incluindo registro H010: INVENTARIO APURACAO ST")
                            _geraRegistroH010ApuracaoST(ConteudoArquivoStringBuilder, DtInicio, DtFinal, DtInventarioApuracaoST)
                        End If
                    Case 32
                        RaiseEvent AndamentoRegistro(32, 45, "Incluindo registro H990: ENCERRAMENTO DO BLOCO H")
                        _geraRegistroH990(ConteudoArquivoStringBuilder)
                    Case 33
                        RaiseEvent AndamentoRegistro(33, 45, "Incluindo registro K001 - Abertura do Bloco K")
                        _geraRegistroK001(ConteudoArquivoStringBuilder, DtInicio)
                    Case 34
                        RaiseEvent AndamentoRegistro(34, 45, "Incluindo registro K990 - Encerramento do Bloco K")
                        _geraRegistroK990(ConteudoArquivoStringBuilder, DtInicio)
                    Case 35
                        RaiseEvent AndamentoRegistro(35, 45, "Incluindo registro 1001: ABERTURA DO BLOCO 1")
                        _geraRegistro1001(ConteudoArquivoStringBuilder, DtInicio, DtFinal, NoLeiaute)
                    Case 36
                        ' 1010 is written only from layout 6 on.
                        If (NoLeiaute >= 6) Then
                            RaiseEvent AndamentoRegistro(36, 45, "Incluindo registro 1010: OBRIGATORIEDADE DE REGISTROS DO BLOCO 1")
                            _geraRegistro1010(ConteudoArquivoStringBuilder, NoLeiaute, DtInventarioApuracaoST, DtInicio, DtFinal)
                        End If
                    Case 37
                        ' Without an ST inventory date, neither 1250 nor 1255 is written.
                        If DtInventarioApuracaoST.HasValue Then
                            RaiseEvent AndamentoRegistro(37, 45, "Incluindo registro 1250: INFORM. DE SALDOS DE RESTITUIÇÃO, RESSARC. E COMPLEMENTAÇÃO DO ICMS")

                            ' The year of DtFinal picks the generator pair. For example, DtFinal
                            ' 31/12/2020 gives year 2020 and uses the Ate2020 versions, while
                            ' DtFinal 31/01/2021 uses the current ones.
                            If DtFinal.Year > 2020 Then
                                _geraRegistro1250(ConteudoArquivoStringBuilder, DtInicio, DtFinal)
                                _geraRegistro1255(ConteudoArquivoStringBuilder, DtInicio, DtFinal)
                            Else
                                Me._geraRegistro1250Ate2020(ConteudoArquivoStringBuilder, DtInicio, DtFinal)
                                Me._geraRegistro1255Ate2020(ConteudoArquivoStringBuilder, DtInicio, DtFinal)
                            End If
                        End If
                    Case 38
                        ' Only companies flagged as fuel sellers get 1300. Step 39 calls the 1350
                        ' generator with no such check.
                        If (Contexto.EmpresaUsuariaBO.IcVendeCombustiveis) Then
                            RaiseEvent AndamentoRegistro(38, 45, "Incluindo registro 1300: MOVIMENTAÇÃO DIÁRIA DE COMBUSTÍVEIS")
                            _geraRegistro1300(ConteudoArquivoStringBuilder, DtInicio, DtFinal)
                        End If
                    Case 39
                        RaiseEvent AndamentoRegistro(39, 45, "Incluindo registro 1350: BicoS")
                        _geraRegistro1350(ConteudoArquivoStringBuilder, DtFinal)
                    Case 40
                        RaiseEvent AndamentoRegistro(40, 45, "Incluindo registro 1600: RECEBIMENTOS COM CARTÃO DE CRÉDITO OU DÉBITO")
                        _geraRegistro1600(ConteudoArquivoStringBuilder, DtInicio, DtFinal)
                    Case 41
                        RaiseEvent AndamentoRegistro(41, 45, "Incluindo registro 1990: ENCERRAMENTO DO BLOCO 1")
                        _geraRegistro1990(ConteudoArquivoStringBuilder)
                    Case 42
                        RaiseEvent AndamentoRegistro(42, 45, "Incluindo registro 9001: ABERTURA DO BLOCO 9")
                        _geraRegistro9001(ConteudoArquivoStringBuilder)
                    Case 43
                        RaiseEvent AndamentoRegistro(43, 45, "Incluindo registro 9900: REGISTROS DO ARQUIVO")
                        ' The 9900 generator receives the layout number fixed in step 1.
                        _geraRegistro9900(ConteudoArquivoStringBuilder, NoLeiaute)
                    Case 44
                        RaiseEvent AndamentoRegistro(44, 45, "Incluindo registro 9990: ENCERRAMENTO DO BLOCO 9")
                        _geraRegistro9990(ConteudoArquivoStringBuilder)
                    Case 45
                        RaiseEvent AndamentoRegistro(45, 45, "Incluindo registro 9999: ENCERRAMENTO DO ARQUIVO DIGITAL.")
                        _geraRegistro9999(ConteudoArquivoStringBuilder)
                End Select
            Next
            ' Resets the flag so the next run does not stop at once. A cancelled run writes
            ' nothing to the stream and returns False.
            Dim IcCancelado As Boolean = Me.Cancelamento
            ' The cancel state is read into IcCancelado before the flag is cleared. Without that
            ' copy, the check below would always see False.
            Me.CancelaExportacao(False)
            If IcCancelado Then
                Return False
            End If
            ' The whole text reaches the stream only here, after every step succeeded. An
            ' exception in any step leaves the stream untouched.
            Comum.Texto.GravaArquivoTexto(ArquivoStream, ConteudoArquivoStringBuilder.ToString)
        Catch ex As Exception
            ' Any step's exception, including the wrapped ones from each generator, goes back to
            ' the caller. Finally then closes the connection.
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        ' Failure is reported by an exception. A cancelled run returns False above;
        ' otherwise the value is True.
        Return True
    End Function

    ''' <summary>
    ''' Passing True makes the generator leave its loop at the next step check. The generator passes
    ''' False after the loop to clear the flag. The method returns the flag's new value.
    ''' </summary>
    Public Function CancelaExportacao(CancelamentoRecebido As Boolean) As Boolean
        Me.Cancelamento = CancelamentoRecebido
        Return Me.Cancelamento
    End Function

    ''' <summary>
    ''' Deleta os registros consolidados e gera os registros atualizados. Caso o estoque na data não tenha fechamento será gerado um fechamento para a data informada
    ''' </summary>
    ''' <param name="DtReferencia">Data de referência do estoque</param>
    ''' <param name="IcIncluirEstoquePositivo"></param>
    ''' <param name="IcIncluirEstoqueNegativo"></param>
    ''' <remarks></remarks>
    Public Sub _PreparaEstoqueConsolidado(DtReferencia As Date, IcIncluirEstoquePositivo As Boolean, IcIncluirEstoqueNegativo As Boolean)
        Dim DtReferenciaLocal As Date
        ' The reference date goes through the shared converter before it is compared with the last
        ' management closing date.
        DtReferenciaLocal = BriviLio.Valor.Comum.Conversor.ConverterStringParaData.ConverterParaData(DtReferencia)
        Dim ObjFechamentoDiarioBP As FechamentoDiarioBP = Me._fechamentoDiarioBP()
        ' The last management closing date is read for the user person in the context. It is
        ' compared with the converted reference date.
        Dim DtUltimoFechamentoGerencial As Date = ObjFechamentoDiarioBP._obterDataDoUltimoFechamentoGerencial(Contexto.CdPessoaUsuaria)
        If DtReferenciaLocal > DtUltimoFechamentoGerencial Then
            ' The actual consolidation is done by the user company object for DtReferencia.
            Contexto.EmpresaUsuariaBO._preparaEstoqueConsolidado(DtReferencia, True)
        Else
            Contexto.EmpresaUsuariaBO._preparaEstoqueConsolidado(DtReferencia, True)
        End If
    End Sub

    ''' <summary>
    ''' Every block line counter and every record counter is set to zero. Each generator shown adds
    ''' one to its block counter and one to its record counter per appended line. A new counter must
    ''' also be zeroed here, or it keeps counting from the previous run.
    ''' </summary>
    Private Sub LimparQtRegistros()
        QtLinhasBloco0 = 0
        QtLinhasBlocoC = 0
        QtLinhasBlocoD = 0
        QtLinhasBlocoE = 0
        QtLinhasBlocoG = 0
        QtLinhasBlocoH = 0
        QtLinhasBlocoK = 0
        QtLinhasBloco1 = 0
        QtLinhasBloco9 = 0
        QtRegistro0000 = 0
        QtRegistro0001 = 0
        QtRegistro0005 = 0
        QtRegistro0100 = 0
        QtRegistro0140 = 0
        QtRegistro0150 = 0
        QtRegistro0175 = 0
        QtRegistro0190 = 0
        QtRegistro0200 = 0
        QtRegistro0205 = 0
        QtRegistro0206 = 0
        QtRegistro0450 = 0
        QtRegistro0460 = 0
        QtRegistro0990 = 0
        QtRegistroB001 = 0
        QtRegistroB990 = 0
        QtRegistroC001 = 0
        QtRegistroC100 = 0
        QtRegistroC110 = 0
        QtRegistroC113 = 0
        QtRegistroC114 = 0
        QtRegistroC140 = 0
        QtRegistroC141 = 0
        QtRegistroC170 = 0
        QtRegistroC171 = 0
        QtRegistroC176 = 0
        QtRegistroC180 = 0
        QtRegistroC185 = 0
        QtRegistroC190 = 0
        QtRegistroC195 = 0
        QtRegistroC197 = 0
        QtRegistroC300 = 0
        QtRegistroC310 = 0
        QtRegistroC320 = 0
        QtRegistroC321 = 0
        QtRegistroC400 = 0
        QtRegistroC405 = 0
        QtRegistroC410 = 0
        QtRegistroC420 = 0
        QtRegistroC425 = 0
        QtRegistroC460 = 0
        QtRegistroC470 = 0
        QtRegistroC490 = 0
        QtRegistroC495 = 0
        QtRegistroC500 = 0
        QtRegistroC590 = 0
        QtRegistroC990 = 0
        QtRegistroD001 = 0
        QtRegistroD100 = 0
        QtRegistroD190 = 0
        QtRegistroD500 = 0
        QtRegistroD590 = 0
        QtRegistroD990 = 0
        QtRegistroE001 = 0
        QtRegistroE100 = 0
        QtRegistroE110 = 0
        QtRegistroE116 = 0
        QtRegistroE200 = 0
        QtRegistroE210 = 0
        QtRegistroE990 = 0
        QtRegistroG001 = 0
        QtRegistroG990 = 0
        QtRegistroH001 = 0
        QtRegistroH005 = 0
        QtRegistroH010 = 0
        QtRegistroH030 = 0
        QtRegistroH990 = 0
        QtRegistroK001 = 0
        QtRegistroK990 = 0
        QtRegistro1001 = 0
        QtRegistro1010 = 0
        QtRegistro1250 = 0
        QtRegistro1255 = 0
        QtRegistro1300 = 0
        QtRegistro1310 = 0
        QtRegistro1320 = 0
        QtRegistro1350 = 0
        QtRegistro1360 = 0
        QtRegistro1370 = 0
        QtRegistro1600 = 0
        QtRegistro1990 = 0
        QtRegistro9001 = 0
        QtRegistro9900 = 0
        QtRegistro9990 = 0
        QtRegistro9999 = 0
    End Sub

    ''' <summary>
    ''' Builds the single 0000 opening line and sets NoLeiaute for the whole run. Any failure, such
    ''' as a short document number or city code, is rethrown with the message prefixed by the record
    ''' code.
    ''' </summary>
    Private Sub _geraRegistro0000(ByRef ConteudoArquivoStringBuilder As StringBuilder, DtInicio As Date, DtFinal As Date, DsPerfil As String, ByRef NoLeiaute As Int32, IcRetificacao As Boolean, PessoaEmitenteBO As PessoaBO)
        Try
            Dim ConteudoLinha As String = String.Empty
            ConteudoLinha &= "|" 'Campo 1
            ConteudoLinha &= "0000|" 'Campo 2

            ' DtInicio before 2012 forces layout 004. Otherwise the first year boundary that
            ' DtFinal falls before decides the layout. For example, DtFinal 31/03/2018 is not
            ' before 01/01/2018 but is before 01/01/2019, so it gets "012" and NoLeiaute 12.
            ' DtFinal in 2021 or later falls to "015".
            If DtInicio < CDate("01/01/2012") Then
                ConteudoLinha &= "004" & "|"
                NoLeiaute = 4
            ElseIf DtFinal < CDate("01/07/2012") Then
                ConteudoLinha &= "005" & "|"
                NoLeiaute = 5
            ElseIf DtFinal < CDate("01/01/2013") Then
                NoLeiaute = 6
                ConteudoLinha &= "006" & "|" 'Campo 3
            ElseIf DtFinal < CDate("01/01/2014") Then
                NoLeiaute = 7
                ConteudoLinha &= "007" & "|" 'Campo 3
            ElseIf DtFinal < CDate("01/01/2015") Then
                NoLeiaute = 8
                ConteudoLinha &= "008" & "|" 'Campo 3
            ElseIf DtFinal < CDate("01/01/2016") Then
                NoLeiaute = 9
                ConteudoLinha &= "009" & "|" 'Campo 3
            ElseIf DtFinal < CDate("01/01/2017") Then
                NoLeiaute = 10
                ConteudoLinha &= "010" & "|" 'Campo 3
            ElseIf DtFinal < CDate("01/01/2018") Then
                NoLeiaute = 11
                ConteudoLinha &= "011" & "|" 'Campo 3
            ElseIf DtFinal < CDate("01/01/2019") Then
                NoLeiaute = 12
                ConteudoLinha &= "012" & "|" 'Campo 3
            ElseIf DtFinal < CDate("01/01/2020") Then
                NoLeiaute = 13
                ConteudoLinha &= "013" & "|" 'Campo 3
            ElseIf DtFinal < CDate("01/01/2021") Then
                NoLeiaute = 14
                ConteudoLinha &= "014" & "|" 'Campo 3
            Else
                NoLeiaute = 15
                ConteudoLinha &= "015" & "|" 'Campo 3
            End If


            ' Field 4 is "0" for an original file and "1" for a retification.
            If IcRetificacao = False Then
                ConteudoLinha &= "0" & "|" 'Campo 4
            Else
                ConteudoLinha &= "1" & "|" 'Campo 4
            End If
            ' Dates are written day, month, year without separators, so 1 March 2018 becomes
            ' "01032018".
            ConteudoLinha &= Format(DtInicio, "ddMMyyyy") & "|" 'Campo 5
            ConteudoLinha &= Format(DtFinal, "ddMMyyyy") & "|" 'Campo 6
            ConteudoLinha &= PessoaEmitenteBO.NmPessoa.Trim & "|" 'Campo 7
            ' After markers are removed, the document number needs at least 14 characters. A
            ' shorter one makes Substring raise, which the Catch reports as a 0000 error.
            ConteudoLinha &= BriviLio.Valor.Comum.ValidarCampo.RetirarMarcadores(PessoaEmitenteBO.CdCgcCpf).Substring(0, 14) & "|" 'Campo 8
            ConteudoLinha &= "" & "|" 'Campo 9 Codigo da unidade da federacao do contribuinte substituido
            ' The city is fetched here and again for field 12. The state abbreviation is cut to
            ' its first two characters.
            ConteudoLinha &= PessoaEmitenteBO._obterCidade(False).DsSiglaUF.Substring(0, 2) & "|" 'Campo 10
            ConteudoLinha &= BriviLio.Valor.Comum.ValidarCampo.RetirarMarcadores(PessoaEmitenteBO.CdIEstRg).Trim & "|" 'Campo 11
            ' The IBGE code must have at least seven characters as text, or Substring raises.
            ConteudoLinha &= PessoaEmitenteBO._obterCidade(False).CdCidadeIBGE.ToString.Substring(0, 7).PadLeft(7, "0"c) & "|" 'Campo 12
            ConteudoLinha &= "" & "|" 'Campo 13
            ConteudoLinha &= "" & "|" 'Campo 14
            ' The profile is copied as received. Nothing here checks that it is "A" or "B".
            ConteudoLinha &= DsPerfil & "|" 'Campo 15
            ConteudoLinha &= "1" & "|" 'Campo 16
            ' Both counters grow by one per line, the block 0 total and the 0000 record total.
            QtLinhasBloco0 += 1
            QtRegistro0000 += 1
            ConteudoArquivoStringBuilder.AppendLine(ConteudoLinha)
        Catch ex As Exception
            Throw New Exception("Houve erro ao gerar o registro 0000; " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the fixed line "|0001|0|" and counts it in block 0.
    ''' </summary>
    Private Sub _geraRegistro0001(ByRef ConteudoArquivoStringBuilder As StringBuilder)
        Try
            Dim ConteudoLinha As String = String.Empty
            ConteudoLinha &= "|" 'Campo 1
            ConteudoLinha &= "0001|" 'Campo 2
            ConteudoLinha &= "0|" 'Campo 3
            QtLinhasBloco0 += 1
            QtRegistro0001 += 1
            ConteudoArquivoStringBuilder.AppendLine(ConteudoLinha)
        Catch ex As Exception
            Throw New Exception("Houve erro ao gerar o registro 0001; " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the 0005 line with the emitting company's name, address, phone and e-mail. Any
    ''' failure is rethrown with the record code prefixed.
    ''' </summary>
    Private Sub _geraRegistro0005(ByRef ConteudoArquivoStringBuilder As StringBuilder, DtFinal As Date, PessoaEmitenteBO As PessoaBO)
        Try
            Dim ConteudoLinha As String = String.Empty
            ConteudoLinha &= "|" 'Campo 1
            ConteudoLinha &= "0005|" 'Campo 2
            ConteudoLinha &= PessoaEmitenteBO.NmFantasia.Trim & "|" 'Campo 3
            ' The postal code loses its markers and is cut to eight characters. At least eight
            ' must remain.
            ConteudoLinha &= BriviLio.Valor.Comum.ValidarCampo.RetirarMarcadores(PessoaEmitenteBO.CdEp).Substring(0, 8).PadLeft(8, "0"c) & "|" 'Campo 4
            ConteudoLinha &= PessoaEmitenteBO.NmTipoLogradouro.Trim & " " & PessoaEmitenteBO.NmLogradouro.Trim & "|" 'Campo 5
            ConteudoLinha &= PessoaEmitenteBO.NoImovel.ToString & "|" 'Campo 6
            ' In Visual Basic, comparing a String with Nothing through "=" is also True for an
            ' empty string. Both cases therefore write an empty field 7.
            If PessoaEmitenteBO.DsComplemento = Nothing Then
                ConteudoLinha &= "|" 'Campo 7
            Else
                ConteudoLinha &= PessoaEmitenteBO.DsComplemento.Trim & "|" 'Campo 7
            End If
            ConteudoLinha &= PessoaEmitenteBO.NmBairro.Trim & "|" 'Campo 8

            ' The raw phone is cut to at most its first 15 characters before markers are
            ' removed.
            Dim CdTelefoneCliente As String = BriviLio.Valor.Comum.ValidarCampo.RetirarMarcadores(Microsoft.VisualBasic.Left(PessoaEmitenteBO.CdTelefone, 15))
            ' For periods ending before 2012, the phone is reduced to 10 digits. If it has 11
            ' digits and the third is 9, that 9 is dropped, so "11987654321" becomes "1187654321". That branch
            ' needs at least 11 digits, and the other branch needs at least 10.
            If DtFinal < CDate("01/01/2012") Then
                If CdTelefoneCliente.Length > 10 AndAlso CdTelefoneCliente.Substring(2, 1) = "9" Then
                    ConteudoLinha &= (CdTelefoneCliente.Substring(0, 2) & CdTelefoneCliente.Substring(3, 8)).PadLeft(10, "0"c) & "|" 'Campo 9
                Else
                    ConteudoLinha &= (CdTelefoneCliente.Substring(0, 2) & CdTelefoneCliente.Substring(2, 8)).PadLeft(10, "0"c) & "|" 'Campo 9
                End If
            Else
                ' From 2012 on, the phone is only left-padded to 11 digits, so "1187654321"
                ' becomes "01187654321". Longer values are kept as they are.
                ConteudoLinha &= CdTelefoneCliente.PadLeft(11, "0"c) & "|" 'Campo 9
            End If
            ' Field 10 is always written empty.
            ConteudoLinha &= "|" 'Campo 10
            ' As with the complement, a Nothing or empty e-mail gives an empty field 11.
            If PessoaEmitenteBO.DsEMailCliente = Nothing Then
                ConteudoLinha &= "|" 'Campo 11
            Else
                ConteudoLinha &= PessoaEmitenteBO.DsEMailCliente.Trim & "|" 'Campo 11
            End If
            QtLinhasBloco0 += 1
            QtRegistro0005 += 1
            ' The line is appended only after all fields are built, so a failure above adds
            ' nothing to the file text.
            ConteudoArquivoStringBuilder.AppendLine(ConteudoLinha)
        Catch ex As Exception
            Throw New Exception("Houve erro ao gerar o registro 0005 (dados da empresa); " & ex.Message)
        End Try
    End Sub
End Class
