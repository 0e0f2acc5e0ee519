' Builds a SPED PIS/COFINS text file for the Matriz company and its filiais over a date range, and
' writes it to the given stream. GerarArquivoSpedCofins first switches to each filial database to
' check that daily closing is done. It then prepares PIS/COFINS calculation bases per filial,
' saves the PIS and COFINS apuração on the Matriz connection, and loads the company, accountant
' and accounting office records. Next it runs 58 ordered steps that append records to one
' StringBuilder, raising AndamentoRegistro for progress, and writes the buffer at the end. The
' shared connection is switched to each filial and restored to the Matriz around every per-filial
' pass, and CanceladoExportacao can stop the run.
Imports System.IO
Imports System.Text
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Controlador

Partial Public Class SpedCofinsBP

#Region "Variáveis privadas"

#End Region

#Region "Evento"

    ''' <summary>
    ''' Returns True when the run finishes without CanceladoExportacao being set. Returns False when
    ''' the filial connections or a daily-closing check fail, or when the export is cancelled; other
    ''' failures propagate as exceptions. CdPessoaUsuariaMatriz is used only to reload the Matriz
    ''' company context after visiting filiais, and DsCNPJMatriz only to obtain the filial
    ''' connections.
    ''' </summary>
    Public Function GerarArquivoSpedCofins(ByRef CdPessoaUsuariaMatriz As Integer,
        ByVal DsCNPJMatriz As String,
                                            ByVal IcAtualizarCstENatureza As Boolean,
                                           ByVal DtInicio As Date,
                                           ByVal DtFinal As Date,
                                           ByVal IcRetificacao As Boolean,
                                           ByVal ArquivoStream As Stream) As Boolean

        ' The loop runs X from 1 to this value, and the 9999 step is Case TOTAL_BLOCOS. Raising it
        ' to add a step therefore also moves 9999 to the new last number, and any case numbered
        ' above it never runs.
        Const TOTAL_BLOCOS As Integer = 58
        Dim X As Integer
        Dim Texto As StringBuilder = New StringBuilder
        ' These settings are read once here from the Matriz company context, before any switching
        ' to filial connections, and are passed unchanged to the per-filial record writers.
        Dim TpApuracao As Integer = Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal
        Dim IcExportaNotaConsumo = Contexto.EmpresaUsuariaBO.IcExportaNotaConsumoPisCofins
        Dim IcExportarNotaDeEntradaSemCredito = Contexto.EmpresaUsuariaBO.IcExportarNotaDeEntradaSemCredito
        ' Fixed codes used both as arguments to the record writers and as values compared with
        ' company settings in the cases below; changing one affects every place it is used.
        Dim FinalidadeDoArquivoCorrente = 1
        Dim IndicadoExportador = 2
        Dim CodigoCompleto = 2
        Dim NaoCumulativo = 2
        Dim TipoDeTributacao As Integer = 3
        Dim TpPagamento As Integer = Contexto.EmpresaUsuariaBO.NoModoControleVendaCartao
        ' Saves the Matriz connection string before any switching; every later call of
        ' _controlarConexaoFiliais(Nothing, DsConexaoMatriz) relies on it to return to the Matriz.
        DsConexaoMatriz = BDados.Conexao.ConnectionString
        ' If the filial connections cannot be obtained, the user gets a modal error, the export is
        ' flagged as cancelled and nothing is written to the stream.
        If Not ObterConexoesFiliais(DsCNPJMatriz) Then
            MsgBox("Erro na conexão com banco de dados. ", MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, "Erro de conexão")
            CanceladoExportacao = True
            Return False
        End If
        ' Every filial is checked before any data is touched. The first one whose daily closing up
        ' to DtFinal is not concluded stops the whole export, so no bases are recalculated while
        ' another filial would block the file.
        For Each ConexaoBO As ConexaoBO In ListConexaoEmpresasBO
            _controlarConexaoFiliais(ConexaoBO, String.Empty)
            ' Loads the filial's company context after switching its connection, so the closing
            ' check runs with that filial's connection and company.
            Contexto.ObterEmpresaUsuariaBO(ModuloSistema.Valor,
                       usuarioVO,
                       ConexaoBO.CdPessoaUsuaria)
            BDados.AbrirConexao()
            If (Not FoiConcluidoFechamentoDiario(DtFinal)) Then
                MsgBox("Antes de gerar o arquivo SPED é necessário concluir o fechamento diário. " & vbNewLine &
                       "Empresa: " & ConexaoBO.CdCnpjOucCpf & " ", MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, "Fechamento diário obrigatório")
                CanceladoExportacao = True
                ' Before returning, closes the filial connection and restores both the Matriz
                ' connection and the Matriz company context for the caller.
                BDados.FecharConexao()
                _controlarConexaoFiliais(Nothing, DsConexaoMatriz)
                Contexto.ObterEmpresaUsuariaBO(ModuloSistema.Valor,
                                               usuarioVO,
                                               CdPessoaUsuariaMatriz)
                Return False
            End If
        Next
        ' After every filial passes, the Matriz connection and company context are restored, and
        ' LimpaRegistros runs on that reopened connection before generation starts.
        _controlarConexaoFiliais(Nothing, DsConexaoMatriz)
        Contexto.ObterEmpresaUsuariaBO(ModuloSistema.Valor,
                                           usuarioVO,
                                           CdPessoaUsuariaMatriz)
        BDados.AbrirConexao()
        LimpaRegistros()

        Try

            RaiseEvent AndamentoRegistro(1, TOTAL_BLOCOS, "Preparando apuração Pis/Cofins")
            'Preparar BC de PIS/COFINS antes de gerar os registros
            For Each ConexaoBO As ConexaoBO In ListConexaoEmpresasBO
                _controlarConexaoFiliais(ConexaoBO, String.Empty)
                BDados.AbrirConexao()
                ' Only when requested, CST and nature are updated for the filial and period,
                ' always before that filial's base preparation.
                If IcAtualizarCstENatureza Then
                    _AtualizarCstENaturezaPisCofins(ConexaoBO.CdPessoaUsuaria, DtInicio, DtFinal)
                End If
                ' The Finally closes each filial connection even if the base preparation throws;
                ' the exception then reaches the outer Catch, which switches back to the Matriz.
                Try
                    _PrepararBaseCalculoPisECofins(ConexaoBO.CdPessoaUsuaria, DtInicio, DtFinal, TipoDeTributacao)
                Finally
                    BDados.FecharConexao()
                End Try
            Next
            ' The PIS and COFINS apuração is saved on the Matriz connection only after the loop
            ' has prepared every filial's bases for DtInicio to DtFinal.
            _controlarConexaoFiliais(Nothing, DsConexaoMatriz)
            _SalvarApuracaoPis(DtInicio, DtFinal, IcExportaNotaConsumo)
            _SalvarApuracaoCofins(DtInicio, DtFinal, IcExportaNotaConsumo)
            ' Reopens the Matriz connection for the lookups and the generation loop that follow.
            BDados.AbrirConexao()
            Dim PessoaEmpresaBO As PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa(False)
            ' The three Pessoa lookups are required. A missing one throws, so the outer Catch
            ' restores the Matriz, the Finally closes the connection and nothing is written to the
            ' stream.
            If PessoaEmpresaBO Is Nothing Then Throw New Exception("Não foi possivel obter a Pessoa EmpresaUsuaria através da EmpresaUsuaria na geração do registro")

            Dim PessoaContadorBO As PessoaBO = _PessoaBP().
                _obter(Contexto.EmpresaUsuariaBO.CdFornecedorContador)
            If PessoaContadorBO Is Nothing Then Throw New Exception("Não foi possivel obter os dados do contador através do cadastro fornecedor.")

            Dim PessoaContabilidadeBO As PessoaBO = _PessoaBP().
                _obter(Contexto.EmpresaUsuariaBO.CdFornecedorEscritorioContabilidade)
            If PessoaContabilidadeBO Is Nothing Then Throw New Exception("Não foi possivel obter os dados da Contabilidade através do cadastro fornecedor.")


            ' Each X runs one Case, and the order of X is the order in which records are appended
            ' to Texto: block 0, then A, C, D, F, M, 1 and finally 9. Cases that visit filiais
            ' must end on a reopened Matriz connection, because the next case assumes it.
            For X = 1 To TOTAL_BLOCOS
                ' Checked before each step, so a cancellation set while the loop runs skips the
                ' remaining steps. The text built so far is still written to the stream below, and
                ' the function returns False.
                If CanceladoExportacao Then Exit For
                Select Case X

                    Case 1
                        ' The step number passed to AndamentoRegistro is X + 1 up to the M100 step
                        ' and equals X from M110 on, always out of TOTAL_BLOCOS. For example, Case
                        ' 1 reports 2 of 58 and Case 58 reports 58 of 58.
                        RaiseEvent AndamentoRegistro(2, TOTAL_BLOCOS, "INCLUINDO REGISTRO 0000 ")
                        _geraRegistro0000(Texto, DtInicio, DtFinal, IcRetificacao, PessoaEmpresaBO)

                    Case 2
                        RaiseEvent AndamentoRegistro(3, TOTAL_BLOCOS, "INCLUINDO REGISTRO 0001 - ABERTURA DO BLOCO 0")
                        _geraRegistro0001(Texto)

                    Case 3
                        RaiseEvent AndamentoRegistro(4, TOTAL_BLOCOS, "INCLUINDO REGISTRO 0100 - DADOS DO CONTABILISTA")
                        _geraRegistro0100(Texto, PessoaContadorBO, PessoaContabilidadeBO, DtFinal)

                    Case 4
                        RaiseEvent AndamentoRegistro(5, TOTAL_BLOCOS, "INCLUINDO REGISTRO 0110 - REGIMES DE APURAÇÃO DA CONTRIBUIÇÃO SOCIAL E DE APROPRIAÇÃO DE CRÉDITO")
                        _geraRegistro0110(Texto, NaoCumulativo, NoLeiaute)

                    Case 5
                        ' 0111 is written only when the company's credit appropriation method
                        ' setting equals 2; otherwise this step appends nothing.
                        If Contexto.EmpresaUsuariaBO.NoMetodoApropriacaoCreditoPisCofins = 2 Then
                            RaiseEvent AndamentoRegistro(6, TOTAL_BLOCOS, "INCLUINDO REGISTRO 0111 - Tabela de Receita Bruta Mensal para Fins de Rateio de Créditos Comuns")
                            _geraRegistro0111(Texto, DtInicio, DtFinal)
                        End If
                    Case 6

                        ' _geraRegistro0140 runs once per filial, each on its own connection and
                        ' with the settings captured at entry. The Matriz connection is then
                        ' restored and reopened for the next step.
                        For Each ConexaoBO As ConexaoBO In ListConexaoEmpresasBO
                            _controlarConexaoFiliais(ConexaoBO, String.Empty)
                            BDados.AbrirConexao()
                            RaiseEvent AndamentoRegistro(7, TOTAL_BLOCOS, "INCLUINDO REGISTRO 0140 - TABELA DE CADASTRO DO ESTABELECIMENTO " & ConexaoBO.CdCnpjOucCpf)
                            _geraRegistro0140(Texto, IcAtualizarCstENatureza, ConexaoBO.CdPessoaUsuaria, DtInicio, DtFinal, CodigoCompleto, TpPagamento, TpApuracao, TipoDeTributacao, IcExportaNotaConsumo, IcExportarNotaDeEntradaSemCredito)
                        Next
                        _controlarConexaoFiliais(Nothing, DsConexaoMatriz)
                        BDados.AbrirConexao()
                    Case 7

                        ' Same per-filial pattern for 0500, passing each filial's CNPJ/CPF.
                        For Each ConexaoBO As ConexaoBO In ListConexaoEmpresasBO
                            _controlarConexaoFiliais(ConexaoBO, String.Empty)
                            BDados.AbrirConexao()
                            RaiseEvent AndamentoRegistro(8, TOTAL_BLOCOS, "INCLUINDO REGISTRO 0500 - Plano de contas contábeis da empresa " & ConexaoBO.CdCnpjOucCpf)
                            _geraRegistro0500(Texto, ConexaoBO.CdPessoaUsuaria, ConexaoBO.CdCnpjOucCpf)
                        Next
                        _controlarConexaoFiliais(Nothing, DsConexaoMatriz)
                        BDados.AbrirConexao()
                    Case 8
                        RaiseEvent AndamentoRegistro(9, TOTAL_BLOCOS, "INCLUINDO REGISTRO 0990: ENCERRAMENTO DO BLOCO 0")
                        _geraRegistro0990(Texto)

                    Case 9
                        RaiseEvent AndamentoRegistro(10, TOTAL_BLOCOS, "INCLUINDO REGISTRO A001 - Abertura do Bloco A")
                        _geraRegistroA001(Texto, DtInicio, DtFinal, NaoCumulativo)
                    Case 10
                        'INCLUINDO REGISTRO A010 - Identificação do Estabelecimento
                        If Contexto.EmpresaUsuariaBO.NoTipoSpedPisCofins = FinalidadeDoArquivoCorrente Then
                            RaiseEvent AndamentoRegistro(11, TOTAL_BLOCOS, "INCLUINDO REGISTRO A010 - Identificação do Estabelecimento")
                            If Contexto.EmpresaUsuariaBO.IcExportaNotaConsumoPisCofins Then _geraRegistroA010(Texto, CodigoCompleto, DtInicio, DtFinal)
                        End If
                    Case 11
                        RaiseEvent AndamentoRegistro(12, TOTAL_BLOCOS, "INCLUINDO REGISTRO A990: Encerramento do Bloco A")
                        _geraRegistroA990(Texto)

                    Case 12
                        RaiseEvent AndamentoRegistro(13, TOTAL_BLOCOS, "INCLUINDO REGISTRO C001: ABERTURA DO BLOCO C")
                        _geraRegistroC001(Texto, FinalidadeDoArquivoCorrente)

                    Case 13
                        ' For each filial, C010 is generated only when the context's
                        ' NoTipoSpedPisCofins equals FinalidadeDoArquivoCorrente; the setting is
                        ' read after switching to that filial's connection.
                        For Each ConexaoBO As ConexaoBO In ListConexaoEmpresasBO
                            _controlarConexaoFiliais(ConexaoBO, String.Empty)
                            BDados.AbrirConexao()
                            If Contexto.EmpresaUsuariaBO.NoTipoSpedPisCofins = FinalidadeDoArquivoCorrente Then
                                RaiseEvent AndamentoRegistro(14, TOTAL_BLOCOS, "INCLUINDO REGISTRO C010: Identificação do Estabelecimento")
                                _geraRegistroC010(Texto, ConexaoBO.CdPessoaUsuaria, ConexaoBO.CdCnpjOucCpf, NaoCumulativo, FinalidadeDoArquivoCorrente, CodigoCompleto, DtInicio, DtFinal)
                            End If
                        Next
                        _controlarConexaoFiliais(Nothing, DsConexaoMatriz)
                        BDados.AbrirConexao()
                    Case 14
                        RaiseEvent AndamentoRegistro(15, TOTAL_BLOCOS, "INCLUINDO REGISTRO C990: ENCERRAMENTO DO BLOCO C")
                        _geraRegistroC990(Texto)
                    Case 15
                        ' IcTemD100 starts False each time this case runs. It becomes True at the
                        ' first filial with D100 or D500 data in the period, but only when the tax
                        ' option equals TipoDeTributacao. Example: with three filiais where only
                        ' the second has D500 rows, the loop stops at the second, the third is
                        ' never opened, and D001 receives True.
                        Dim IcTemD100 As Boolean
                        For Each ConexaoBO As ConexaoBO In ListConexaoEmpresasBO
                            _controlarConexaoFiliais(ConexaoBO, String.Empty)
                            BDados.AbrirConexao()
                            If Not IcTemD100 Then

                                If Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = TipoDeTributacao Then
                                    If _ExisteRegistroSpedD100(ConexaoBO.CdPessoaUsuaria, DtInicio, DtFinal) OrElse _ExisteRegistroSpedD500(ConexaoBO.CdPessoaUsuaria, DtInicio, DtFinal) Then
                                        IcTemD100 = True
                                        Exit For
                                    End If
                                Else
                                    IcTemD100 = False
                                End If
                            End If
                        Next
                        ' Runs even after Exit For, so D001 is always written on the Matriz
                        ' connection.
                        _controlarConexaoFiliais(Nothing, DsConexaoMatriz)
                        BDados.AbrirConexao()
                        RaiseEvent AndamentoRegistro(16, TOTAL_BLOCOS, "INCLUINDO REGISTRO D001: Abertura do Bloco D")
                        _geraRegistroD001(Texto, IcTemD100, TipoDeTributacao)
                    Case 16
                        For Each ConexaoBO As ConexaoBO In ListConexaoEmpresasBO
                            _controlarConexaoFiliais(ConexaoBO, String.Empty)
                            BDados.AbrirConexao()
                            ' D010 is generated per filial only when the tax option equals
                            ' TipoDeTributacao.
                            If (Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = TipoDeTributacao) Then
                                RaiseEvent AndamentoRegistro(17, TOTAL_BLOCOS, "INCLUINDO REGISTRO D010: Identificação do Estabelecimento")
                                _geraRegistroD010(Texto, ConexaoBO.CdPessoaUsuaria, ConexaoBO.CdCnpjOucCpf, DtInicio, DtFinal)
                            End If
                        Next
                        _controlarConexaoFiliais(Nothing, DsConexaoMatriz)
                        BDados.AbrirConexao()
                    Case 17
                        RaiseEvent AndamentoRegistro(18, TOTAL_BLOCOS, "INCLUINDO REGISTRO D990: Encerramento do Bloco D")
                        _geraRegistroD990(Texto)
                    Case 18
                        RaiseEvent AndamentoRegistro(19, TOTAL_BLOCOS, "INCLUINDO REGISTRO F001: Abertura do Bloco F")
                        _geraRegistroF001(Texto, FinalidadeDoArquivoCorrente)
                    Case 19
                        For Each ConexaoBO As ConexaoBO In ListConexaoEmpresasBO
                            _controlarConexaoFiliais(ConexaoBO, String.Empty)
                            BDados.AbrirConexao()
                            ' Progress is raised for every filial, but F010 is generated only when
                            ' NoTipoSpedPisCofins equals the value held in NaoCumulativo.
                            RaiseEvent AndamentoRegistro(20, TOTAL_BLOCOS, "INCLUINDO REGISTRO F010: Identificação do Estabelecimento")
                            If (Contexto.EmpresaUsuariaBO.NoTipoSpedPisCofins = NaoCumulativo) Then _geraRegistroF010(Texto, ConexaoBO.CdPessoaUsuaria, ConexaoBO.CdCnpjOucCpf, DtInicio, DtFinal)
                        Next
                        _controlarConexaoFiliais(Nothing, DsConexaoMatriz)
                        BDados.AbrirConexao()
                    Case 20
                        RaiseEvent AndamentoRegistro(21, TOTAL_BLOCOS, "INCLUINDO REGISTRO F990: Encerramento do Bloco F")
                        _geraRegistroF990(Texto)

                    Case 21
                        RaiseEvent AndamentoRegistro(22, TOTAL_BLOCOS, "INCLUINDO REGISTRO M001: Abertura do Bloco M")
                        _geraRegistroM001(Texto)

                    Case 22
                        RaiseEvent AndamentoRegistro(23, TOTAL_BLOCOS, "INCLUINDO REGISTRO M100: Crédito de PIS/PASEP Relativo ao Período")
                        ' M100, M500, M700, 1100 and 1500 are each gated on the tax option
                        ' equalling TipoDeTributacao. M200 and M600 are always generated and
                        ' receive TipoDeTributacao as an argument.
                        If (Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = TipoDeTributacao) Then _geraRegistroM100(Texto, DtInicio, DtFinal, TipoDeTributacao)

                    Case 23

                    Case 24
                        RaiseEvent AndamentoRegistro(24, TOTAL_BLOCOS, "INCLUINDO REGISTRO M110: Ajustes do Crédito de PIS/PASEP Apurado")
                        ' M110 receives the CdPessoaUsuaria of the context, which at this point is
                        ' the Matriz company reloaded before generation.
                        _geraRegistroM110(Texto, Contexto.EmpresaUsuariaBO.CdPessoaUsuaria)
                    Case 25
                        RaiseEvent AndamentoRegistro(25, TOTAL_BLOCOS, "INCLUINDO REGISTRO M200: Consolidação da Contribuição para o PIS/PASEP do Período")
                        _geraRegistroM200(Texto, DtInicio, DtFinal, TipoDeTributacao)
                    Case 26
                        RaiseEvent AndamentoRegistro(26, TOTAL_BLOCOS, "INCLUINDO REGISTRO M300: Contribuição de PIS/PASEP Diferida em Períodos Anteriores - Valores a Pagar no Período")
                        _geraRegistroM300(Texto)

                    Case 27
                        RaiseEvent AndamentoRegistro(27, TOTAL_BLOCOS, "INCLUINDO REGISTRO M350:PIS/PASEP - Folha de Salários")
                        _geraRegistroM350(Texto)

                    Case 28
                        RaiseEvent AndamentoRegistro(28, TOTAL_BLOCOS, "INCLUINDO REGISTRO M400: Receitas Isentas, Não Alcançadas pela Incidência da Contribuição, Sujeitas à Alíquota Zero ou de Vendas com Suspensão – PIS/PASEP")
                        _geraRegistroM400(Texto, DtInicio, DtFinal)

                    Case 29
                        RaiseEvent AndamentoRegistro(29, TOTAL_BLOCOS, "INCLUINDO REGISTRO M500: Crédito de COFINS Relativo ao Período")
                        If (Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = TipoDeTributacao) Then _geraRegistroM500(Texto, DtInicio, DtFinal, TipoDeTributacao)

                    Case 30
                        RaiseEvent AndamentoRegistro(30, TOTAL_BLOCOS, "INCLUINDO REGISTRO M505: Detalhamento da Base de Cálculo do Crédito Apurado no Período – COFINS")

                    Case 31
                        RaiseEvent AndamentoRegistro(31, TOTAL_BLOCOS, "INCLUINDO REGISTRO M510: Ajustes do Crédito de COFINS Apurado")
                        _geraRegistroM510(Texto)

                    Case 32

                        RaiseEvent AndamentoRegistro(32, TOTAL_BLOCOS, "INCLUINDO REGISTRO M600: Consolidação da Contribuição para a Seguridade Social - COFINS do Período")
                        _geraRegistroM600(Texto, DtInicio, DtFinal, TipoDeTributacao)

                    Case 33
                        RaiseEvent AndamentoRegistro(33, TOTAL_BLOCOS, "INCLUINDO REGISTRO M700: COFINS Diferida em Períodos Anteriores - Valores a Pagar no Período")
                        If (Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = TipoDeTributacao) Then _geraRegistroM700(Texto)

                    Case 34
                        RaiseEvent AndamentoRegistro(34, TOTAL_BLOCOS, "INCLUINDO REGISTRO M800: Receitas Isentas, Não Alcançadas pela Incidência da Contribuição, Sujeitas à Alíquota Zero ou de Vendas com  Suspensão – COFINS")
                        _geraRegistroM800(Texto, DtInicio, DtFinal)

                    Case 35
                        RaiseEvent AndamentoRegistro(35, TOTAL_BLOCOS, "INCLUINDO REGISTRO M990: Encerramento do Bloco M")
                        _geraRegistroM990(Texto)

                    Case 36
                        RaiseEvent AndamentoRegistro(36, TOTAL_BLOCOS, "INCLUINDO REGISTRO 1001: Abertura do Bloco 1")
                        _geraRegistro1001(Texto, DtInicio, DtFinal, IndicadoExportador)

                    Case 37
                        RaiseEvent AndamentoRegistro(37, TOTAL_BLOCOS, "INCLUINDO REGISTRO 1010: Processo Referenciado – Ação Judicial")
                        _geraRegistro1010(Texto)
                    Case 38
                        RaiseEvent AndamentoRegistro(38, TOTAL_BLOCOS, "INCLUINDO REGISTRO 1020: Processo Referenciado – Processo Administrativo")
                        _geraRegistro1020(Texto)

                    Case 39
                        RaiseEvent AndamentoRegistro(39, TOTAL_BLOCOS, "INCLUINDO REGISTRO 1100: Controle de Créditos Fiscais – PIS/PASEP")
                        If (Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = TipoDeTributacao) Then _geraRegistro1100(Texto, DtInicio)

                    Case 40
                        RaiseEvent AndamentoRegistro(40, TOTAL_BLOCOS, "INCLUINDO REGISTRO 1101: Apuração de Crédito Extemporâneo - Documentos e Operações de Períodos Anteriores – PIS / PASEP")
                        _geraRegistro1101(Texto)

                    Case 41
                        RaiseEvent AndamentoRegistro(41, TOTAL_BLOCOS, "INCLUINDO REGISTRO 1200: Contribuição Social Extemporânea – PIS/PASEP")
                        _geraRegistro1200(Texto)

                    Case 42
                        RaiseEvent AndamentoRegistro(42, TOTAL_BLOCOS, "INCLUINDO REGISTRO 1210:Detalhamento da Contribuição Social Extemporânea – PIS/PASEP")
                        _geraRegistro1210(Texto)

                    Case 43
                        RaiseEvent AndamentoRegistro(43, TOTAL_BLOCOS, "INCLUINDO REGISTRO 1220: Demonstração do Crédito a Descontar da Contribuição Extemporânea – PIS/PASEP")
                        _geraRegistro1220(Texto)

                    Case 44
                        RaiseEvent AndamentoRegistro(44, TOTAL_BLOCOS, "INCLUINDO REGISTRO 1300: Controle dos Valores Retidos na Fonte – PIS/PASEP")
                        _geraRegistro1300(Texto)

                    Case 45
                        RaiseEvent AndamentoRegistro(45, TOTAL_BLOCOS, "INCLUINDO REGISTRO 1500:Controle de Créditos Fiscais – COFINS")
                        If (Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = TipoDeTributacao) Then _geraRegistro1500(Texto, DtInicio)

                    Case 46
                        RaiseEvent AndamentoRegistro(46, TOTAL_BLOCOS, "INCLUINDO REGISTRO 1501: Apuração de Crédito Extemporâneo - Documentos e Operações de Períodos Anteriores – COFINS")
                        _geraRegistro1501(Texto)

                    Case 47
                        RaiseEvent AndamentoRegistro(47, TOTAL_BLOCOS, "INCLUINDO REGISTRO 1600:Contribuição Social Extemporânea – COFINS")
                        _geraRegistro1600(Texto)

                    Case 48
                        RaiseEvent AndamentoRegistro(48, TOTAL_BLOCOS, "INCLUINDO REGISTRO 1610: Detalhamento da Contribuição Social Extemporânea – COFINS")
                        _geraRegistro1610(Texto)

                    Case 49
                        RaiseEvent AndamentoRegistro(49, TOTAL_BLOCOS, "INCLUINDO REGISTRO 1620:Demonstração do Crédito a Descontar da Contribuição Extemporânea – COFINS")
                        _geraRegistro1620(Texto)

                    Case 50
                        RaiseEvent AndamentoRegistro(50, TOTAL_BLOCOS, "INCLUINDO REGISTRO 1700: Controle dos Valores Retidos na Fonte – COFINS")
                        _geraRegistro1700(Texto)

                    Case 51
                        RaiseEvent AndamentoRegistro(51, TOTAL_BLOCOS, "INCLUINDO REGISTRO 1800: Incorporação Imobiliária – RET")
                        _geraRegistro1800(Texto)
                    Case 52
                        RaiseEvent AndamentoRegistro(52, TOTAL_BLOCOS, "INCLUINDO REGISTRO 1809: Processo Referenciado")
                        _geraRegistro1809(Texto)
                    Case 53
                        For Each ConexaoBO As ConexaoBO In ListConexaoEmpresasBO
                            _controlarConexaoFiliais(ConexaoBO, String.Empty)
                            BDados.AbrirConexao()
                            RaiseEvent AndamentoRegistro(53, TOTAL_BLOCOS, "INCLUINDO REGISTRO 1900: Consolidação dos Documentos Emitidos por Pessoa Jurídica Submetida ao Regime de
                                                                          Tributação com Base no Lucro Presumido – Regime de Caixa ou de Competência")
                            ' 1900 is generated per filial only when the tax option equals the
                            ' value held in NaoCumulativo, a different condition from the block M
                            ' credit records.
                            If (Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = NaoCumulativo) Then _geraRegistro1900(Texto, ConexaoBO.CdPessoaUsuaria, DtInicio, DtFinal)
                        Next
                        _controlarConexaoFiliais(Nothing, DsConexaoMatriz)
                        BDados.AbrirConexao()

                    Case 54
                        RaiseEvent AndamentoRegistro(54, TOTAL_BLOCOS, "INCLUINDO REGISTRO 1990: Encerramento do Bloco 1")
                        _geraRegistro1990(Texto)

                    Case 55
                        RaiseEvent AndamentoRegistro(55, TOTAL_BLOCOS, "INCLUINDO REGISTRO 9001: Abertura do Bloco 9")
                        _geraRegistro9001(Texto)

                    Case 56
                        ' The block 9 steps follow every other block; keep new record steps before
                        ' Case 55 so the file still ends with block 9.
                        RaiseEvent AndamentoRegistro(56, TOTAL_BLOCOS, "INCLUINDO REGISTRO 9900: Registros do Arquivo")
                        _geraRegistro9900(Texto)

                    Case 57
                        RaiseEvent AndamentoRegistro(57, TOTAL_BLOCOS, "INCLUINDO REGISTRO 9990: Encerramento do Bloco 9")
                        _geraRegistro9990(Texto)


                    ' TOTAL_BLOCOS is 58, so 9999 is the last record appended.
                    Case TOTAL_BLOCOS
                        RaiseEvent AndamentoRegistro(58, TOTAL_BLOCOS, "INCLUINDO REGISTRO 9999: Encerramento do Arquivo Digital")
                        _geraRegistro9999(Texto)

                End Select
            Next
            ' The whole file is written to the stream in one call after the loop ends, so an
            ' exception at any earlier step leaves the stream unwritten by this method.
            Comum.Texto.GravaArquivoTexto(ArquivoStream, Texto.ToString)
        Catch ex As Exception
            ' Switches back to the Matriz before rethrowing so the caller is not left on a filial
            ' connection; the Finally then closes the connection.
            _controlarConexaoFiliais(Nothing, DsConexaoMatriz)
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        ' Returns False when the export was cancelled during the loop, even though the partial
        ' text was already written above.
        If CanceladoExportacao Then Return False Else Return True
    End Function

#End Region

End Class
