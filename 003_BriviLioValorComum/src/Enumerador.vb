''' <summary>
''' Each nested enum holds codes that are kept as Integer values in the database. Renumbering a
''' member, or reordering members that take implicit values, changes the meaning of rows already
''' saved. Visual Basic accepts two members with the same value without error, so check for clashes
''' when adding one.
''' </summary>
Public Class Enumerador

    ''' <summary>
    ''' Same values as EmprestimoOrigemEDestino. There is no 0, so an unset value is neither source.
    ''' </summary>
    Enum NoOrigemDestinoRecurso
        CaixaGeral = 1
        ContaBanco = 2
    End Enum

    ''' <summary>
    ''' Tipo de movimento a ser registrado no KardexProduto
    ''' </summary>
    Enum TipoMovimentoKardex

        ''' <summary>
        ''' 0-Tipo de Kardex Invalido.
        ''' </summary>
        TipoKardexInvalido = 0

        ''' <summary>
        ''' 10-Entrada: Compras
        ''' </summary>
        EntradaCompra = 10

        ''' <summary>
        ''' 11-Entrada: Sobras.
        ''' </summary>
        Sobra = 11

        ''' <summary>
        ''' 12-Entrada: Devolução de Venda (Uso de NFC-e)
        ''' </summary>
        EntradaDevolucaoDeVendas = 12

        ''' <summary>
        ''' 13-Entrada de Produto: Transferência de Embalagens entre Produtos (Envase)
        ''' </summary>
        EntradaTransferenciaEmbalagem = 13

        ''' <summary>
        ''' 14-Ajuste de Diferencia de Cadastro Produtos x Kardex x LMC
        ''' </summary>
        EntradaAjusteDiferencaKardexXLMC = 14

        ''' <summary>
        ''' 15-Importação do Estoque Inicial do Sistema Legado.
        ''' </summary>
        EntradaEstoqueInicial = 15

        ''' <summary>
        ''' 16-Entrada por transferencia de Almoxarifado ou transferência entre empresas de um mesmo grupo
        ''' </summary>
        EntradaTransferenciaAlmoxarifado = 16


        ''' <summary>
        ''' 20-Saida: Retorno por Vendas
        ''' </summary>
        SaidaVenda = 20

        ''' <summary>
        ''' 21-Saida: Perda
        ''' </summary>
        Perda = 21

        ''' <summary>
        ''' #23-Saida de Produto: Transferência de Embalagens entre Produtos (Envase)
        ''' </summary>
        SaidaTransferenciaEmbalagem = 23

        ''' <summary>
        ''' #24-Ajuste de Diferencia de Cadastro Produtos x Kardex x LMC
        ''' </summary>
        SaidaAjusteDiferencaKardexXLMC = 24

        ''' <summary>
        ''' 25-Saida: Devoluçao de Compras
        ''' </summary>
        SaidaDevolucao = 25

        ''' <summary>
        ''' 26-Saída por transferencia de Almoxarifado ou transferência entre empresas de um mesmo grupo
        ''' </summary>
        SaidaTransferenciaAlmoxarifado = 26
    End Enum


    ''' <summary>
    ''' Only 1 and 9 are defined, and 2 to 8 are unused. NivelDeAcesso is a different scale, where 2
    ''' already means Completo.
    ''' </summary>
    Enum NoNivelAcesso

        ''' <summary>
        ''' 1-Nivel de acesso Usuario
        ''' </summary>
        Usuario = 1

        ''' <summary>
        ''' 9-Nivel de acesso Administrador
        ''' </summary>
        Administrador = 9

    End Enum


    ''' <summary>
    ''' Listagem das Operações que podem ter em euma nota de entrada
    ''' </summary>
    Enum OperacaoNotaEntrada

        ''' <summary>
        ''' 0-OPERACAO_INDEFINIDA
        ''' </summary>
        EntradaIndefinida = 0

        ''' <summary>
        ''' 10-Entrada-COMPRA PARA COMERCIALIZAÇÃO
        ''' </summary>
        CompraParaComercializacao = 10

        '''12-ENTRADA-TRANSFERENCIA ENTRE FILIAL
        TransferenciaEntreFilial = 12


        ''' <summary>
        ''' 20-ENTRADA-BONIFICACAO, DOACAO OU BRINDE
        ''' </summary>
        BonificacaoDoacaoBrinde = 20

        ''' <summary>
        ''' 21-ENTRADA-REMESSA DE BEM POR COMODATO
        ''' </summary>
        RemessaBemPorComodato = 21

        ''' <summary>
        ''' 32-ENTRADA-MERCADORIA PARA DEMONSTRACAO
        ''' </summary>
        MercadoriaParaDemonstracao = 32

        ''' <summary>
        ''' 40-ENTRADA-DE COMPRA PARA CONSUMO
        ''' </summary>
        CompraParaConsumo = 40

        ''' <summary>
        ''' 41-ENTRADA-COMPRA DO ATIVO IMOBILIZADO
        ''' </summary>
        CompraAtivoImobilizado = 41

        ''' <summary>
        ''' 50-TROCA SEM EMISSAO DE NF DEVOLUCAO NFE ANTERIOR
        ''' </summary>
        TrocaSemEmissaoNfDevolucaoAnterior = 50

        ''' <summary>
        ''' 90-MATERIAL PARA PROMOCAO E VENDA
        ''' </summary>
        MaterialParaPromocaoVenda = 90

        ''' <summary>
        ''' 93-ENTRADA-RETORNO DE REMESSA DE CONSERTO
        ''' </summary>
        RetornoRemessaConserto = 93

        ''' <summary>
        ''' 94-ENTRADA-COMPRA Para ENTREGA FUTURA
        ''' </summary>
        CompraParaEntregaFutura = 94

        ''' <summary>
        ''' 96-ENTRADA-RESTITUICAO DE ICMS ST ASPECTO QUANTITATIVO
        ''' </summary>
        RestituicaoDeIcmsSTAspectoQuantitativo = 96

        ''' <summary>
        ''' 97-ENTRADA-COMPLEMENTO DE ICMS ST ASPECTO QUANTITATIVO
        ''' </summary>
        ComplementoDeIcmsSTAspectoQuantitativo = 97

        ''' <summary>
        ''' 98-DEVOLUCAO DE VENDA (NFC-e)
        ''' </summary>
        DevolucaoDeVenda = 98

    End Enum


    ''' <summary>
    ''' Self-issued models 101 to 103 are the third-party codes 1 to 3 plus 100. NFC-e 104 and 105
    ''' have no third-party counterpart at 4 or 5.
    ''' </summary>
    Enum TipoNF

        ''' <summary>
        ''' 01 - Nota Fiscal modelo 1/1-A.
        ''' </summary>
        Modelo1EmissaoTerceiro = 1

        ''' <summary>
        ''' 02 - Nota Fiscal de Venda a Consumidor.
        ''' </summary>
        SerieDEmissaoTerceiro = 2

        ''' <summary>
        ''' 03-NF-e
        ''' Designa as Notas geradas em sistemas externos
        ''' </summary>
        NFeEmissaoTerceiro = 3

        ''' <summary>
        ''' 06 - Nota Fiscal/Conta de Energia Elétrica.
        ''' </summary>
        Modelo6EnergiaEletrica = 6

        ''' <summary>
        ''' 18 - Cupom Fiscal (ECF - Emissor de Cupom Fiscal) Cupom Fiscal emitido por ECF, conforme ato COTEPE 38/02.
        ''' </summary>
        ECF = 18

        ''' <summary>
        ''' 21 - Nota Fiscal de Serviço de Telecomunicação.
        ''' </summary>
        Modelo22Telecomunicacao = 21

        ''' <summary>
        ''' 22 - Nota Fiscal De Serviço De Comunicação.
        ''' </summary>
        Modelo21Comunicacao = 22

        ''' <summary>
        ''' 28-Gás
        ''' </summary>
        Modelo28Gas = 28

        ''' <summary>
        ''' 29-Nota fiscal de consumo de água canalizada
        ''' </summary>
        Modelo29Agua = 29


#Region " Modelos de Notas Próprias BriviLio"

        ''' <summary>
        ''' 101 - Modelo1EmissaoPropria
        ''' </summary>
        Modelo1EmissaoPropria = 101

        ''' <summary>
        ''' 102 - SerieDEmissaoPropria
        ''' </summary>
        SerieDEmissaoPropria = 102

        ''' <summary>
        ''' 103-NFeEmissaoPropria
        ''' </summary>
        NFeEmissaoPropria = 103

        ''' <summary>
        ''' 104-Maquina registradora(NFCeEmissaoPropria)
        ''' </summary>
        NFCeEmissaoPropria = 104

        ''' <summary>
        ''' 105-Maquina registradora(NFCeEmissaoPropriaJetOil)
        ''' </summary>
        NFCeEmissaoPropriaJetOil = 105

        ''' <summary>
        ''' 255 - Servico
        ''' </summary>
        Servico = 255

#End Region
        ' Other names the code gives to these models.
        NFC_e = NFCeEmissaoPropria

    End Enum

    ''' <summary>
    ''' Qual requisito dos itens de produtos deseja conceder como brinde
    ''' </summary>
    Enum ConcederBrinde

        ''' <summary>
        ''' Não deseja conceder o brinde
        ''' </summary>
        NaoConcederBrinde = 0

        ''' <summary>
        ''' O brinde será concedido conforme a regra de preço recebido pelo caixa (Maior ou Menor)
        ''' </summary>
        ConcederBrindeRespeitarCriterio = 1

        ''' <summary>
        ''' O brinde será concedido independente do preço recebido pelo caixa
        ''' </summary>
        ConcederBrindeIgnorarCriterioDePrecoDeVenda = 2

    End Enum

    ''' <summary>
    ''' There is no 0, so an unset field is neither sale nor invoice.
    ''' </summary>
    Enum QuandoConsiderarCondEspecialPreco

        ''' <summary>
        ''' 1-Quando for feita a venda de produtos
        ''' </summary>
        NaVenda = 1


        ''' <summary>
        ''' 2-Quando for gerado o documento de Fatura
        ''' </summary>
        NaFatura = 2

    End Enum


    ''' <summary>
    ''' No member has 1. An unset value is NaoIdentificar. Rfid is 2, as in NoModoIdentificarCaixa.
    ''' </summary>
    Enum NoModoIdentificarFrentista

        NaoIdentificar = 0

        Rfid = 2

        UsuarioESenha = 3

    End Enum


    Enum tipoSped
        ''' <summary>
        ''' Tipo SPED usado para o registro 0200 
        ''' </summary>
        fiscal = 1
        ''' <summary>
        ''' Tipo do SPED usado no registro 0500
        ''' </summary>
        PisCofins = 2
        ECF_RJ = 3
    End Enum

    ''' <summary>
    ''' Tipos de Pedidos realizados pelo sistema 
    ''' </summary>
    Public Enum FlTipoPedidoFeitoAutomacao
        ''' <summary>
        ''' These numbers are shared with TipoPedidoFeitoAutomacao, which adds 4.
        ''' </summary>
        FoiPedidoOProximo = 1
        FoiPedidoPorNumero = 2
        ImportadoDeString = 3
    End Enum

    ''' <summary>
    ''' Aba para carregar na janela da Frota
    ''' </summary>
    Enum NoExpanir

        GrupoComputador = 1

        GrupoLogErros = 2

        GrupoLogBackup = 3

    End Enum

    ''' <summary>
    ''' O campo indicador pode ter estes 2 tipos de valores
    ''' </summary>
    Enum IndicadorContaContaContabil

        ''' <summary>
        ''' 1-Conta Sintetica
        ''' </summary>
        Sintetico = 1

        ''' <summary>
        ''' 2-Conta Analitica
        ''' </summary>
        Analitico = 2
    End Enum

    ''' <summary>
    ''' Natureza de uma conta contábil
    ''' </summary>
    Enum NaturezaContaContabil

        ''' <summary>
        ''' 1-Contas de Ativo
        ''' </summary>
        ContasDeAtivo = 1

        ''' <summary>
        ''' 2-Contas de Passivo
        ''' </summary>
        ContasDePassivo = 2

        ''' <summary>
        ''' 3-Patrimonio Líquido
        ''' </summary>
        PatrimonioLiquido = 3

        ''' <summary>
        ''' 4-Contas de Resultado
        ''' </summary>
        ContasDeResultado = 4

        ''' <summary>
        ''' 5-Contas de Compensação
        ''' </summary>
        ContasDeCompensacao = 5

        ''' <summary>
        ''' 9-Outras
        ''' </summary>
        Outras = 9
    End Enum

    Enum NoRegraAcumulo

        ''' <summary>
        ''' 1-Parcial Se Algum Tipo de Recebimento Permitir
        ''' </summary>
        ParcialSeAlgumTipoRecebimentoPermitir = 1

        ''' <summary>
        ''' 2-Total Somente Se Todos Os Tipos de Recebimento Permitir
        ''' </summary>
        TotalSomenteSeTodosRecebimentoPermitir = 2

    End Enum


    ''' <summary>
    ''' Indefinido 0 is what an unset field holds.
    ''' </summary>
    Enum LocalidadeBD

        ''' <summary>
        ''' 0-Indefinido
        ''' </summary>
        Indefinido = 0

        ''' <summary>
        ''' 1-Local
        ''' </summary>
        Local = 1

        ''' <summary>
        ''' 2-Servidor
        ''' </summary>
        Servidor = 2

        ''' <summary>
        ''' 3-Automacao
        ''' </summary>
        Automacao = 3

        ''' <summary>
        ''' 4-Sincronizador Brivilio
        ''' </summary>
        Brivilio = 4

        ''' <summary>
        ''' 5-Sincronizador PDV 
        ''' </summary>
        SincronizacaoPDV = 5

        ''' <summary>
        ''' 6-Sincronizador Servidor 
        ''' </summary>
        SincronizacaoServidor = 6

    End Enum

    ''' <summary>
    ''' Kind of value a column of a search list holds.
    ''' </summary>
    Enum TipoCampo
        _inteiro = 1
        _DataHora = 2
        _ByteInt = 3
        _Boolean = 4
    End Enum

    ''' <summary>
    ''' Indefinido 0 is what an unset field holds.
    ''' </summary>
    Enum TipoBD

        ''' <summary>
        ''' 0-Indefinido
        ''' </summary>
        Indefinido = 0


        ''' <summary>
        ''' 1-Banco de Dados Sql Server
        ''' </summary>
        SqlServer = 1

        ''' <summary>
        ''' 2-Banco de Dados PostGreSql
        ''' </summary>
        PostGreSql = 2

        ''' <summary>
        ''' 3-Banco de Dados local SQLite
        ''' </summary>
        LocalSqlLite = 3

        ' Other names the callers use for the same types.
        BDSQLSERVER = SqlServer
        SQL_Server = SqlServer
        BDPOSTGRESQL = PostGreSql
        PostGre = PostGreSql
        SQLSERVER2008 = SqlServer

    End Enum

    ''' <summary>
    ''' Same 1 to 5 numbering as AndamentoResgateFidelidadeAdministadora and NoAndamento. There is
    ''' no 0, so an unset value is no status.
    ''' </summary>
    Enum FidelidadeAdministadoraStatus
        Pendente = 1
        Negado = 2
        autorizado = 3
        Cancelado = 4
        Confirmado = 5
    End Enum

    ''' <summary>
    ''' 1 to 6 add points and 97 to 99 remove them. 7 to 96 are unused, and ADefinir 0 is the
    ''' default.
    ''' </summary>
    Enum NoOperacao
        ''' <summary>
        ''' 00-OPERACAO A DEFINIR
        ''' </summary>
        ADefinir = 0

        ''' <summary>
        ''' 01-ACUMULO DE PONTUACAO POR COMPRA COM CUPOM FISCAL
        ''' </summary>
        AcumuloPorCompraComCupomFiscal = 1

        ''' <summary>
        ''' 02-ACUMULO DE PONTUACAO POR COMPRA COM NOTA FISCAL
        ''' </summary>
        AcumuloPorCompraComNotaFiscal = 2

        ''' <summary>
        ''' 03-ACUMULO DE PONTUACAO POR ABASTECIMENTO
        ''' </summary>
        AcumuloPorAbastecimento = 3

        ''' <summary>
        ''' 04-ACUMULO DE PONTUACAO ANIVERSARIO DO CLIENTE
        ''' </summary>
        AcumuloAniversário = 4

        AcumuloDiaDaProfissão = 5

        ''' <summary>
        ''' Acumulo Manual
        ''' </summary>
        AcumuloManual = 6

        ''' <summary>
        ''' 97-PONTOS EXPIROU
        ''' </summary>
        PontosExpirou = 97

        ''' <summary>
        ''' 98-RESGATE MANUAL DE PONTOS
        ''' </summary>
        ResgateManual = 98

        ''' <summary>
        ''' 99-RESGATE VIA SISTEMA
        ''' </summary>
        ResgateViaSistema = 99

    End Enum

    ''' <summary>
    ''' On a price of 10.00 with a factor of 5: AcrescimoPercentual gives 10.50, AcrescimoValor
    ''' 15.00, DescontoPercentual 9.50 and DescontoValor 5.00. Selecione 0 is the unset value.
    ''' </summary>
    Enum TipoAlteracaoPreco
        Selecione = 0
        AcrescimoPercentual = 1
        AcrescimoValor = 2
        DescontoPercentual = 3
        DescontoValor = 4
    End Enum

    ''' <summary>
    ''' 12 and 11 are not the System.Net.SecurityProtocolType values for these protocols, which are
    ''' 3072 for Tls12 and 768 for Tls11. Casting one of these members straight to
    ''' SecurityProtocolType gives an undefined protocol value.
    ''' </summary>
    Enum NoSecurityProtocolTypeTls
        Tls12 = 12
        Tls11 = 11
    End Enum

    Enum NoTipoIntegracaoCartaoNFe

        PagamentoIntegrado = 1

        PagamentoNaoIntegrado = 2

    End Enum

    ''' <summary>
    ''' This numbering differs from NoBandeira. Sorocred is 4 here and 3 there, 3 here is American
    ''' Express, and "others" is 99 here but 0 there. Convert between the two by name, never by
    ''' value.
    ''' </summary>
    Enum NoBandeiraOperadoraCartaoNFe
        Visa = 1
        Mastercard = 2
        AmericamExpress = 3
        Sorocred = 4
        Outros = 99
        American_Express = AmericamExpress
    End Enum

    Enum NoBandeira
        Outras = 0

        Visa = 1

        Mastercard = 2

        Sorocred = 3

        ELO = 4

        Diners = 5

        Agiplan = 6

        Banescard = 7

        Cabal = 8

        Credsystem = 9

        Esplanada = 10

        Credz = 11

        Hipercard = 12

        CUP = 13

        Sicredi = 14

        Avista = 15

        JCB = 16

        Titulo = 17

        Convenio = 18

        CreditoDigital = 19

        CupomEletronico = 20

        CupomPapel = 21

        PagamentoRecorrente = 22

    End Enum

    Public Enum NOTIPOSERVICO
        RESTFULL = 1
        DLL = 2
    End Enum


    Enum TipoCartao
        Selecione = 0
        Debito = 1
        Credito = 2
    End Enum

    ''' <summary>
    ''' AguardandoProcessar is 5, which is above the finished states 3 and 4. A test such as "value
    ''' &gt;= ConcluidoComErro" therefore also catches work that is still waiting. Compare members
    ''' one by one instead of relying on numeric order.
    ''' </summary>
    Enum AndamentoProcessamento

        ''' <summary>
        ''' 0-Nenhum.
        ''' </summary>
        Nenhum = 0

        ''' <summary>
        ''' 1-Em Processamento.
        ''' </summary>
        EmProcessamento = 1

        ''' <summary>
        ''' 2-Ignorado.
        ''' </summary>
        Ignorado = 2

        ''' <summary>
        ''' 3-Concluído com Erro.
        ''' </summary>
        ConcluidoComErro = 3

        ''' <summary>
        ''' 4-Concluído com Sucesso.
        ''' </summary>
        ConcluidoComSucesso = 4

        ''' <summary>
        ''' 5-Aguardando Processar.
        ''' </summary>
        AguardandoProcessar = 5

        ''' <summary>
        ''' 6 to 18: the other kinds of report the synchronisation routines raise (each with the error
        ''' text of the record it could not send, receive or delete).
        ''' </summary>
        Mensagem = 6
        InformacaoAdicional = 7
        Exibir = 8
        Alerta = 9
        Normal = 10
        Cancelado = 11
        Exclusao = 12
        Conexao = 13
        EnviadoServidor = 14
        AcaoServidor = 15
        Incremento = 16
        TempoIndeterminado = 17
        outro = 18

        ' Other names the code gives to these values.
        Erro = ConcluidoComErro
        Erros = ConcluidoComErro
        ErroProcessamento = ConcluidoComErro
        ProcessandoErro = ConcluidoComErro
        ProcessamentoComErros = ConcluidoComErro
        ErrodeSincronizacao = ConcluidoComErro
        ERRO_AO_RECEBER_DADOS = ConcluidoComErro
        ComErro = ConcluidoComErro
        atErro = ConcluidoComErro
        aperr = ConcluidoComErro
        Errado = ConcluidoComErro
        Falha = ConcluidoComErro
        ComFalha = ConcluidoComErro
        Excecao = ConcluidoComErro
        EXC_EXCEPTION = ConcluidoComErro
        Completado = ConcluidoComSucesso
        COMPLETO = ConcluidoComSucesso
        ConexaoSucesso = ConcluidoComSucesso
        Processando = EmProcessamento
        Sincronizando = EmProcessamento
        Atualizando = EmProcessamento
        AguardandoConcluir = AguardandoProcessar
        InformacoesAdicionais = InformacaoAdicional
        ArquivoAviso = Alerta
        ExclusaoLocal = Exclusao
        Excluindo = Exclusao

    End Enum

    ''' <summary>
    ''' NaoSeAplica 9 sits outside the 0 to 2 sequence. Indefinido 0 is the default.
    ''' </summary>
    Enum AndamentoImpressaoPerdaNoECF

        ''' <summary>
        ''' 00-Indefinido
        ''' </summary>
        Indefinido = 0

        ''' <summary>
        ''' 01-Aguardando Impressão
        ''' </summary>
        AguardandoImpressao = 1

        ''' <summary>
        ''' 02-Impresso
        ''' </summary>
        Impresso = 2

        ''' <summary>
        ''' 09-NãoSeAplica
        ''' </summary>
        NaoSeAplica = 9

    End Enum

    Enum NoProgramaFidelidadeAdministradora

        ''' <summary>
        ''' 01-Programa Litrus
        ''' </summary>
        ProgramaLitrus = 1
        ''' <summary>
        ''' 02-Beblue
        ''' </summary>
        Beblue = 2
        ''' <summary>
        ''' 03-PostoAki
        ''' </summary>
        PostoAki = 3
    End Enum

    ''' <summary>
    ''' 3 is unused, so Cancelado keeps 4, the value it has in the five-state fidelity status enums.
    ''' Finalizado 2 takes the number that Negado has there.
    ''' </summary>
    Enum AndamentoDescontoFidelidadeAdministadora
        Pendente = 1
        Finalizado = 2
        Cancelado = 4
    End Enum

    ''' <summary>
    ''' Same numbers as AndamentoDescontoFidelidadeAdministadora: 1, 2 and 4, with 3 unused.
    ''' </summary>
    Enum AndamentoAcumuloFidelidadeAdministadora
        Pendente = 1
        Finalizado = 2
        Cancelado = 4
    End Enum

    Enum AndamentoResgateFidelidadeAdministadora
        Pendente = 1
        Negado = 2
        autorizado = 3
        Cancelado = 4
        Confirmado = 5
    End Enum

    ''' <summary>
    ''' Situação da transação TEF.
    ''' </summary>
    Enum AndamentoTransacaoTEF

        ''' <summary>
        ''' 0-Iniciada Localmente. (esta transação sera enviada para o Brivilio)
        ''' </summary>
        IniciadaLocal = 0

        ''' <summary>
        ''' 1-Iniciada em TEF House.\n(Brivilio recebeu dados de autorização pendente e iniciou a transação)
        ''' </summary>
        IniciadaTefHouse = 1

        ''' <summary>
        ''' 2-Pendente de Confirmação.
        ''' </summary>
        Pendente = 2

        ''' <summary>
        ''' 11-Confirmada em PDV. 
        ''' (Brivilio recebeu informação do PDV de que a transação foi confirmada, 
        ''' enviará este dado ao TEF House)
        ''' </summary>
        ConfirmadaPDV = 11

        ''' <summary>
        ''' 12-Confirmada em ADM.
        ''' (Brivilio enviou a confirmação do PDV ao TEF House)
        ''' </summary>
        ConfirmadaADM = 12

        ''' <summary>
        ''' 13-Concluída.
        ''' (TEF House confirmou o recebimento)
        ''' </summary>
        Concluída = 13

        ''' <summary>
        ''' 21-Cancelada em PDV. 
        ''' (Brivilio recebeu informação do PDV de que a transação foi cancelada, 
        ''' enviará este dado ao TEF House.)
        ''' </summary>
        CanceladaPDV = 21

        ''' <summary>
        ''' 22-Negada.
        ''' (Brivilio recebeu informação da TEF House que não conseguiu autorização, nem deu tempo para a transação pendente)
        ''' </summary>
        Negada = 22


        ''' <summary>
        ''' 23-Servidor Fora do Ar.
        ''' </summary>
        ServidorForaDoAr = 23

        ''' <summary>
        ''' 24-Sem Carteiras Digitais.
        ''' </summary>
        SemCarteirasDigitais = 24

    End Enum

    Enum AndamentoRegistroPerdaComunicacao
        Nenhum = 0
        SemComunicacao = 1
        ComunicacaoRestabelecida = 2
    End Enum

    ''' <summary>
    ''' 0 is TodasAsVendas, so an unset field targets every sale rather than none. The combined
    ''' targets 4 and 5 are codes of their own and not sums: TipoVenda 1 plus GrupoDeClientes 2
    ''' would give 3, which is Cliente.
    ''' </summary>
    Enum NoPublicoAlvo
        TodasAsVendas = 0
        TipoVenda = 1
        GrupoDeClientes = 2
        Cliente = 3
        TipoVendaEGrupoDeClientes = 4
        TipoVendaECliente = 5
    End Enum

    ''' <summary>
    ''' States come in pairs where "printed" is "awaiting" plus 1: 1 to 2 for loss, 3 to 4 for
    ''' return, 5 to 6 for alert. Nenhum 0 is the default.
    ''' </summary>
    Enum AndamentoImpressaoPerdaComunicacao
        Nenhum = 0
        AguardandoRelPerda = 1
        ImpressoRelPerda = 2
        AguardandoRelRetorno = 3
        ImpressoRelRetorno = 4
        AguardandoRelAlerta = 5
        ImpressoRelAlerta = 6
    End Enum

    ''' <summary>
    ''' Indefinido 0 is the default origin.
    ''' </summary>
    Enum OrigemTransacaoTEF
        Indefinido = 0
        SiTefConvencional = 1
        NtkConvencional = 2
        NtkPosWeb = 3
        SiTefPos = 4
        Sage = 5
        SmartTEF = 6
        Sitef_Direto = SiTefConvencional
    End Enum

    Enum TipoTransacaoTEF

        ''' <summary>
        ''' 0-Indefinido
        ''' </summary>
        Indefinido = 0

        ''' <summary>
        ''' 1-Venda
        ''' </summary>
        Venda = 1

        ''' <summary>
        ''' 2-Cancelamento
        ''' </summary>
        Cancelamento = 2

        ''' <summary>
        ''' 3-Administrativa
        ''' </summary>
        Administrativa = 3

        ' A payment started at the register is a sale.
        IniciarTransacaoTEF = Venda

    End Enum

    ''' <summary>
    ''' The numbers match NoLeiauteImportacao for Cielo 1, Rede 2, Getnet 3, Policard 4, Sipag 7 and
    ''' Sitef 8. Valecard is 5 here but 6 there, because the layout enum gives 5 to GetnetV8. 6 is
    ''' unused here.
    ''' </summary>
    Enum IdAdministradoraCartao
        Cielo = 1
        Rede = 2
        Getnet = 3
        Policard = 4
        Valecard = 5
        Sipag = 7
        Sitef = 8
    End Enum


    ''' <summary>
    ''' 10 and 20 are shared with TipoDocumentoDebito. 31 stands outside that pair.
    ''' </summary>
    Enum OrigemRecebimento
        ''' <summary>
        ''' 10-Recebimento de Contas a Receber
        ''' </summary>
        RecebimentoContas = 10

        ''' <summary>
        ''' 20-Recebimento de Vendas
        ''' </summary>
        RecebimentoVendas = 20

        ''' <summary>
        ''' 31-Troco de Dinheiros por um vale.
        ''' </summary>
        TrocaDinheiroPorVale = 31

        ''' <summary>
        ''' 32-Emissão de documento fiscal eletrônico (NF-e/NFC-e)
        ''' </summary>
        EmissaoDFe = 32

        ''' <summary>
        ''' 33-Cupom fiscal (ECF)
        ''' </summary>
        Ecf = 33

    End Enum


    ''' <summary>
    ''' Origem da criação do registro
    ''' </summary>
    Enum OrigemRegistro

        ''' <summary>
        ''' 1-Automação
        ''' </summary>
        Automacao = 1

        ''' <summary>
        ''' 2-Gerado
        ''' </summary>
        Gerado = 2

        ''' <summary>
        ''' 3-Digitado
        ''' </summary>
        Digitado = 3

    End Enum

    Enum TipoDocumentoDebito
        RecebimentoDeConta = 10 'Conta a receber 
        RecebimentoDeVenda = 20 '  Conta a receber gerada por transação de cartão e programa Livre
    End Enum

    Enum SincronizacaoEnviadaOuRebida
        Recebida = 1
        Enviada = 2
    End Enum

    ''' <summary>
    ''' Values equal DateTime.Month, so a month number casts directly. 0, the default, is no month.
    ''' </summary>
    Enum MesesDoAno
        Janeiro = 1
        Fevereiro = 2
        Marco = 3
        Abril = 4
        Maio = 5
        Junho = 6
        Julho = 7
        Agosto = 8
        Setembro = 9
        Outubro = 10
        Novembro = 11
        Dezembro = 12
    End Enum

    ''' <summary>
    ''' Modelos dos Bicos usados
    ''' </summary>
    Enum ModeloAutomacaoBombas
        ''' <summary>
        ''' Variants with and without Identifid are not told apart by parity: CBC06Identifid is 3
        ''' and CBC06 is 4, but FusionUsandoDLLSemIdentifid is 6 and the Com variant is 7. Nenhuma 0
        ''' is the default.
        ''' </summary>
        Nenhuma = 0
        CBC04 = 1
        IMS02 = 2
        CBC06Identifid = 3
        CBC06 = 4
        FusionEmulandoCBC04 = 5
        FusionUsandoDLLSemIdentifid = 6
        FusionUsandoDLLComIdentifid = 7
        HorustechIdentifid = 8
        Horustech = 9
        HorustechTWC = 10
        CESNA = 11
        ECR = 12
        FournecourOPW = 13
        DismacBlue = 14
        OPWV2 = 15
        OPW = 16
        Procomp = 17
        ForUse = 18
    End Enum

    ''' <summary>
    ''' Modelos de Impressora
    ''' </summary>
    Enum ModeloImpressora
        ''' <summary>
        ''' Only 1, 2, 5 and 7 are defined, so an unset field matches no model.
        ''' </summary>
        DarumaDR800 = 1
        Epson = 2
        BematechFiscalModificado = 5
        Bematech = 7
    End Enum

    ''' <summary>
    ''' Modelos de Teclado
    ''' </summary>
    Enum ModeloTecladoSenha
        ''' <summary>
        ''' Teclado ainda não foi configurado.
        ''' </summary>
        NaoConfigurado = 0
        Geterc = 1

    End Enum

    ''' <summary>
    ''' M1-Portas comunicação(PortaAutomacaoSerial,PortaAutomacaoSocket)
    ''' </summary>
    Enum TipoPortaAutomacao
        ''' <summary>
        ''' PortaIndefinida 0 is the default.
        ''' </summary>
        PortaIndefinida = 0
        PortaAutomacaoSerial = 1
        PortaAutomacaoSocket = 2

        ' Other names the code gives to these ports.
        Serial = PortaAutomacaoSerial
        PortaSerial = PortaAutomacaoSerial
        PortaSeria = PortaAutomacaoSerial
        SerialPort = PortaAutomacaoSerial
        toSerial = PortaAutomacaoSerial
        Socket = PortaAutomacaoSocket
        toSocket = PortaAutomacaoSocket
        PortaRede = PortaAutomacaoSocket
        NaoInformado = PortaIndefinida
        NaoDefinido = PortaIndefinida
    End Enum


    Enum TipoCaixa
        Pista = 1
        TrocaDeOleo = 2
        Lavacao = 3
        Escritorio = 4

        ' The situation of the register (SituacaoCaixa), compared under this enum's name.
        Aberto = SituacaoCaixa.Aberto
    End Enum

    ''' <summary>
    ''' 1-Exibição do Quebradao 
    ''' </summary>
    Enum FormaDescontoQuebra

        CobrarIntegral = 1 '- Leva para o proprio Bico o Desconto de Quebra

        CobrarDiferenca = 2 '- Leva para o Frentista o Desconto de Quebra

    End Enum


    ''' <summary>
    ''' Same values and meaning as FormaDescontoQuebra.
    ''' </summary>
    Enum FormaDescontaQuebraCartaFrete
        CobrarIntegral = 1 '- Leva para o proprio Bico o Desconto de Quebra
        CobrarDiferenca = 2 '- Leva para o Frentista o Desconto de Quebra
    End Enum

    ''' <summary>
    ''' MenorPeso takes the smaller of the two weights. With 30,000 kg at departure and 29,950 kg on
    ''' arrival, it uses 29,950 kg.
    ''' </summary>
    Enum FormaCalculoCartaFrete

        PesoSaida = 1

        PesoChegada = 2

        MenorPeso = 3

    End Enum

    ''' <summary>
    ''' Only Indefinido has an explicit value. PesoSaida, PesoChegada and MenorPeso take 1, 2 and 3
    ''' by position, the same numbers FormaCalculoCartaFrete gives them explicitly. Inserting a
    ''' member shifts every later value.
    ''' </summary>
    Enum TipoPesoParaCalculo
        Indefinido = 0
        PesoSaida
        PesoChegada
        MenorPeso
    End Enum


    ''' <summary>
    ''' Values are implicit: Indefinido 0, Digitado 1, DocumentoRecebido 2, Faturado 3. A new state
    ''' must go at the end to keep existing rows valid.
    ''' </summary>
    Enum SituacaoCartaFrete
        Indefinido = 0
        Digitado
        DocumentoRecebido
        Faturado
    End Enum

    ''' <summary>
    ''' Tipo das Movimentações de Cfop Sat
    ''' </summary>
    Enum TpImpNfEnum

        ''' <summary>
        ''' Não deve emitir nota
        ''' </summary>
        Nao = 1

        ''' <summary>
        ''' Emitir nota de venda no PDV e Gerencial
        ''' </summary>
        NaVenda = 11

        ''' <summary>
        ''' Emitir nota de Fatura no PDV e Gerencial
        ''' </summary>
        NaFatura = 12

    End Enum

    ''' <summary>
    ''' 1 to 3 match OrigemRegistro and OrigemAbastecimento. The 4 here is RemanescentePAF, while
    ''' OrigemAbastecimento names its 4 Remanescente.
    ''' </summary>
    Public Enum TpOrigemRegistro
        Automacao = 1
        Gerado = 2
        Digitado = 3
        RemanescentePAF = 4
        ' Pilot rows stand outside the totalizer sequence, like the remaining ones.
        Piloto = RemanescentePAF
    End Enum

    ''' <summary>
    ''' Regra de mensagem nas telas dos caixa
    ''' </summary>
    Public Enum RegraEmissaoVendaCaixa

        ''' <summary>
        ''' Não existe esta regra para o Caixa controle
        ''' </summary>
        NaoExisteRegraEmissaVendaCaixa = 0

        ''' <summary>
        ''' Se a data do abastecimento vendável for diferente da data do caixa não deixa confirmar a venda
        ''' </summary>
        DataAbastecimentoIgualDataCaixa = 1

        ''' <summary>
        ''' Se a data do movimento do ecf for diferente da data do caixa nao deixa confirmar a venda
        ''' </summary>
        DataMovimentoECFIgualDataCaixa = 2

    End Enum


    ''' <summary>
    ''' For 3.333 units at 1.50 the raw total is 4.9995. At two decimals, Arredondamento gives 5.00
    ''' and Truncamento 4.99. Selecione 0 is what an unset field holds.
    ''' </summary>
    Enum CalculoValorTotalProduto
        Selecione = 0
        Arredondamento = 1
        Truncamento = 2
    End Enum

    ''' <summary>
    ''' All three values are implicit: Indefinido 0, AVista 1, APrazo 2. An unset field therefore
    ''' reads as Indefinido.
    ''' </summary>
    Enum FormaGenericaDeVencimento
        Indefinido
        AVista
        APrazo
    End Enum

    ''' <summary>
    ''' Declaração da clara do Usuario do sistema
    ''' </summary>
    Enum Opcao
        ''' <summary>
        ''' Selecione is 255, not 0. A field left at its default value of 0 therefore reads as Nao
        ''' rather than as "nothing chosen".
        ''' </summary>
        Selecione = 255
        Nao = 0
        Sim = 1
    End Enum

    ''' <summary>
    ''' Codes run from 1 to 31 without gaps. There is no 0.
    ''' </summary>
    Enum NoMotivoRejeicao
        CartaoInvalido = 1
        OutrosErros = 2
        TransSaqueCartaoElectron = 3
        BancoEmissorInv = 4
        DtTransacao = 5
        CodAutoriacao = 6
        NoParcelaInvalido = 7
        TransFinanEstabInvalido = 8
        CartaoBoletimProtetor = 9
        NoCartaoInvalido = 10
        TransacaoNaoAutorizada = 11
        TransacaoInvalida = 12
        VlTransacaoInvalido = 13
        CartaoVencido = 14
        BancoEmissorSemComunicao = 15
        DesbalPlanoParcelado = 16
        VendaParceladoCartaoEmitidoExterior = 17
        VlParcelaMenorPermitido = 18
        TransacaoDuplicada = 19
        BINNaoCadastrado = 20
        TransSaqueCartaoElectronInvalido = 21
        VendajaProcessada = 22
        MoedaInvalida = 23
        TotalPrestacaoDifVlVenda = 24
        ComprovanteVendaSemValorPrestacao = 25
        CompraAcimaDoLimite = 26
        ComprovanteVendairregular = 27
        EstabBordeiroInvalido = 28
        ComprovanteVendaSemAssinatura = 29
        ComprovanteVendaIlegivel = 30
        Estorno = 31
    End Enum

#Region " Propriedades TEF "


    ''' <summary>
    ''' Situação da venda.
    ''' </summary>
    Enum NoAndamentoVenda
        ''' <summary>
        ''' 00-Iniciando
        ''' </summary>
        Iniciando = 0
        ''' <summary>
        ''' 01-Vendendo
        ''' </summary>
        Vendendo = 1
        ''' <summary>
        ''' 02-Preparado Para Envio
        ''' </summary>
        PreparadaPEnvio = 2
        ''' <summary>
        ''' 03-Concluída
        ''' </summary>
        Concluida = 3
        ''' <summary>
        ''' 04-Cancelando pela nota substituta (emitida em contingência)
        ''' </summary>
        CancelandoUsandoNotaSubstituta = 4
        ''' <summary>
        ''' 05-Aguardando baixa (venda importada de XML)
        ''' </summary>
        AguardandoBaixa = 5

        ' Other names the code gives to these values.
        AguardandoEmissaoDeNFE = PreparadaPEnvio
        AguardandoImpressaoDaNFEDoCliente = Concluida
        Baixado = Concluida


    End Enum


    ''' <summary>
    ''' Seção de Modo de autorização da Contas Coligadas
    ''' </summary>
    Enum NoModoAutorizacaoRecebimento

        ''' <summary>
        ''' Nada Selecionado
        ''' </summary>
        Nenhum = 0

        ''' <summary>
        ''' 01-TEF Cartões de Credito e Debito
        ''' </summary>
        TEFCartao = 1

        ''' <summary>
        ''' 02-TEF Cheques
        ''' </summary>
        TEFCheque = 2

        ''' <summary>
        ''' Autogestão de Cartões de Crédito
        ''' </summary>
        TECBANCartao = 3

        ''' <summary>
        ''' Autogestão de Cheques
        ''' </summary>
        TEFBANCHEQUE = 4

        ''' <summary>
        ''' 05-SiTef Cartões
        ''' </summary>
        SITEFCartao = 5


        ''' <summary>
        ''' 06-SITEF Cartões de Combustivel
        ''' </summary>
        SITEFCartaoCombustivel = 6

        ''' <summary>
        ''' 07-SiTef Cheques
        ''' </summary>
        SITEFCheque = 7

        ''' <summary>
        ''' 08-Cashbackbeblue
        ''' </summary>
        Cashbackbeblue = 8

        ''' <summary>
        ''' 09-Sage
        ''' </summary>
        SAGE = 9

        ''' <summary>
        ''' 10-SiTef Carteira Digital
        ''' </summary>
        SITEFCarteiraDigital = 10

        ''' <summary>
        ''' 11-Posto Aki
        ''' </summary>
        PostoAki = 11

    End Enum

#End Region

    Enum RespSeguro

        ''' <summary>
        ''' 1-Por conta do emitente do MDF-e
        ''' </summary>
        EmitenteDoMDFe = 1

        ''' <summary>
        ''' 2-Por conta do Responsável pela contratação do MDF-e
        ''' </summary>
        ResponsavelPelaContratacao = 2

    End Enum


    ''' <summary>
    ''' Começar a operar com manifestação em 01-10-2016
    ''' </summary>
    Enum TipoEventoManifestacao

        ''' <summary>
        ''' 0-Sem Manifestar (esta opcao nao estara disponivel no orgao fiscal)
        ''' </summary>
        SemManifestar = 0

        ''' <summary>
        ''' 2-Confirmada (Confirmação do recebimento por todos os itens)
        ''' </summary>
        Confirmada = 2

        ''' <summary>
        ''' 3-ciencia (Ciencia do recebimento por partes dos itens)
        ''' </summary>
        Ciencia = 3

        ''' <summary>
        ''' 4-Desconhecida (Não me confirmo os dados da suposta nota fiscal emitida para me
        ''' </summary>
        Desconhecida = 4

        ''' <summary>
        ''' 5-Não realizada
        ''' </summary>
        Realizada = 5
    End Enum


    ''' <summary>
    ''' Começar a operar em 01-10
    ''' </summary>
    Enum EventoDeManifestacao
        ''' <summary>
        ''' The values are NF-e event type codes and are declared out of numeric order: Confirmada
        ''' 210200 is the smallest. TipoEventoManifestacao gives the same names 2, 3 and 4, so
        ''' convert between the two by name. Only SemManifestar is 0 in both.
        ''' </summary>
        SemManifestar = 0
        Ciencia = 210210
        Confirmada = 210200
        Desconhecida = 210220
        NaoRealizada = 210240
    End Enum

    Enum FlPermissao
        FlOpcaoProibida = 0
        FlOpcaoPermitida = 1
    End Enum

    Enum FlLiberarXdiasJuros
        Nao = 0
        Sim = 1
    End Enum

    Enum NoModoIdentificacao
        ''' <summary>
        ''' 01-CartaoPVC
        ''' </summary>
        CartaoPVC = 1
        ''' <summary>
        ''' CartãoEtiquetaRFID
        ''' </summary>
        CartãoEtiquetaRFID = 2
        ''' <summary>
        ''' CodigoOuCPF
        ''' </summary>
        CodigoOuCPF = 3
        ''' <summary>
        ''' 04-Veiculo
        ''' </summary>
        Veiculo = 4

    End Enum

    Enum NoModoCalcularAcumuloVeiculo
        ''' <summary>
        ''' 01-Independente.
        ''' </summary>
        ComMesmoVecimentoENaoFaturado = 1
        ''' <summary>
        ''' 02-Independente do faturamento.
        ''' </summary>
        ComMesmoVencimentoIdenpendenteDoFaturamento = 2
    End Enum

    ''' <summary>
    ''' Liberado 2 and Bloqueado 3 match SituacaoDoCredito. 1 is unused here.
    ''' </summary>
    Enum SituacaoCredito
        ''' <summary>
        ''' 2-Liberado
        ''' </summary>
        Liberado = 2
        ''' <summary>
        ''' 3-Bloqueado
        ''' </summary>
        Bloqueado = 3
    End Enum

    Enum SituacaoCaixa
        Aberto = 1
        Encerrado = 2
        Fechado = 3
        Conferido = 4
    End Enum

    Enum DigitarCampoExtra
        ''' <summary>
        ''' 00-Não Digitar
        ''' </summary>
        NaoDigitar = 0
        ''' <summary>
        ''' 01-Sim Digitar e não Restringir
        ''' </summary>
        SimDigitarNaoRestringir = 1
        ''' <summary>
        ''' 02-Sim Digitar e Restringir
        ''' </summary>
        SimDigitarCampoExtraRestringir = 2

    End Enum

    ''' <summary>
    ''' Permitida is declared first, but Proibida holds 0, so an unset value denies access. The
    ''' numbers are the same as FlPermissao: 0 forbidden, 1 allowed.
    ''' </summary>
    Enum PermissaoDeAcesso
        Permitida = 1
        Proibida = 0
    End Enum

    ''' <summary>
    ''' Sim is 1, but CInt(True) is -1 in Visual Basic, so a Boolean converted with CInt lands on no
    ''' member here. The same holds for Ativo, Conciliado, Situacao, FlLiberarXdiasJuros,
    ''' AbastecimentoBaixado, AbastecimentoEAfericao and AutomacaoCompativelComPreset.
    ''' Convert.ToInt32(True) gives 1.
    ''' </summary>
    Enum Permitido
        Nao = 0
        Sim = 1
    End Enum

    Enum Ativo
        Nao = 0
        Sim = 1
    End Enum

    Enum Conciliado
        Nao = 0
        Sim = 1
    End Enum


    ''' <summary>
    ''' Same 0 to 5 in the same order as EstadoChequeTroco under other names: Emitido 2 is Gerado 2,
    ''' EmSuprimento 3 is FeitoSuprimento 3, FeitoTroco 4 is EntregueComoTrocoAoCliente 4.
    ''' </summary>
    Enum NoHistoricoChequeTroco
        Indefinido = 0
        Devolvido = 1
        Emitido = 2
        EmSuprimento = 3
        FeitoTroco = 4
        DevolvidoPeloCliente = 5

    End Enum

#Region " Proximas Permissoes"

    Enum NoSituacaoEmpenho


        ''' <summary>
        ''' 1-Pendente
        ''' </summary>
        Pendente = 1

        ''' <summary>
        ''' 2-Concluído
        ''' </summary>
        Concluido = 2
    End Enum

    Enum SituacaoPagamento


        ''' <summary>
        ''' 1-Pendente
        ''' </summary>
        Pendente = 1

        ''' <summary>
        ''' 2-Pago Parcialmente
        ''' </summary>
        PagoParcialmente = 2


        ''' <summary>
        ''' 3-Liquidado
        ''' </summary>
        Liquidado = 3

    End Enum



    Enum NoTipoBrindeFidelidade

        ''' <summary>
        ''' 1-Objeto
        ''' </summary>
        Objeto = 1

        ''' <summary>
        ''' 2-Desconto
        ''' </summary>
        Desconto = 2


    End Enum


#Region "ModoCalculoDinheiroNoCaixaVendasRecebimentos"

    ''' <summary>
    ''' Chave do enumerador para restrição da Forma de contratação ou pode estar algum problema.
    ''' </summary>
    Enum NoTipoFrete


        ''' <summary>
        ''' '9-Sem Cobrança de Frete
        ''' </summary>
        SemCobrancaDeFrete = 9

        ''' <summary>
        ''' '0-Por Conta do Emitente do CT-e
        ''' </summary>
        PorContaDoEmitente = 0

        ''' <summary>
        ''' '1-Por Conta do Destinatário/Remetente
        ''' </summary>
        PorContaDoDestinatario = 1

        ''' <summary>
        ''' '2-Por Conta de Terceiros
        ''' </summary>
        PorContaDeTerceiros = 2

    End Enum

    Enum ModoCalculoDinheiroNoCaixaVendasRecebimentos
        RecebimentoEmDinheiroNosCupons = 1
        SangriasEmDinheiro = 2
    End Enum

#End Region

    ''' <summary>
    ''' Chave do enumerador para restrição da Forma de contratação ou pode estar algum problema.
    ''' </summary>
    Enum NoTipoResumoEDI
        ''' <summary>
        ''' 01-Venda
        ''' </summary>
        Venda = 1

        ''' <summary>
        ''' 02-Ajuste de Credito
        ''' </summary>
        AjusteCredito = 2

        ''' <summary>
        ''' 03-Ajuste de Debito
        ''' </summary>
        AjusteDebito = 3

        ''' <summary>
        ''' 04-Pacote Cielo
        ''' </summary>
        PacoteCielo = 4

        ''' <summary>
        ''' 05-Reagendamento
        ''' </summary>
        Reagendamento = 5

        ''' <summary>
        ''' 06-Previsão de Pagamento futuro
        ''' </summary>
        PrevisaoPagamentoFuturo = 6

        ''' <summary>
        ''' 07-Pagamento Normal
        ''' </summary>
        PagamentoNormal = 7

        ''' <summary>
        ''' 08-Antecipação de Crédito
        ''' </summary>
        AntecipacaoCredito = 8

        ''' <summary>
        ''' 09-Rejeição de Antecipação
        ''' </summary>
        RejeicaoAntecipacao = 9

        ''' <summary>
        ''' 10-Pagamento de Antecipação Rejeitada
        ''' </summary>
        PagamentoAntecipacaoRejeitada = 10

        ''' <summary>
        ''' 11-Pagamento Pendente
        ''' </summary>
        PagamentoPendente = 11

        ''' <summary>
        ''' 12-Cobrança Interna
        ''' </summary>
        CobrancaInterna = 12

        ''' <summary>
        ''' 13-Rotativo
        ''' </summary>
        Rotativo = 13


        ''' <summary>
        ''' 14-Parcel Sem Juros
        ''' </summary>
        ParcelamentoSemJuros = 14

    End Enum


#End Region


    ''' <summary>
    ''' 1 to 3 match FlTipoPedidoFeitoAutomacao. ContadorAutomacaoMenorBanco 4 exists only here.
    ''' </summary>
    Enum TipoPedidoFeitoAutomacao
        FoiPedidoOProximo = 1
        FoiPedidoPorNumero = 2
        ImportadoDeString = 3
        ContadorAutomacaoMenorBanco = 4
    End Enum


    Enum TipoNacionalidade
        Brasileira = 1
        Estrangeira = 2
    End Enum

    Enum TipoEstadoCivil
        Solteiro = 1
        Casado = 2
        Desquitado = 3
        Divorciado = 4
        Viuvo = 5
    End Enum


    Enum TipoSexo
        Feminino = 1
        Masculino = 2
    End Enum

    Enum NoTipoNotaFiscal
        NotaSaida = 1
        NotaEntrada = 2
    End Enum


    ''' <summary>
    ''' Nenhum 0 is the default, and ADefinir 4 comes after the real kinds.
    ''' </summary>
    Public Enum TipoPessoa
        Nenhum = 0
        Fisica = 1
        Juridica = 2
        ProdutorRural = 3
        ADefinir = 4
    End Enum
    Public Enum TipoEstoque
        Todos = -1
        SomentePositivo = 2
        SomenteNegativo = 3
        PositivoENegativo = 4
        EstoqueZerado = 5
    End Enum
    Enum TipoRestricaoDeVenda
        NaoDefinido = 0
        TodosDesdeQueNaoConsteProibicao = 1
        SomenteItensComLiberacao = 2
        AtravesDeEmpenho = 3
        AtravesDeCentroDeCusto = 4
    End Enum

    Enum SituacaoProduto
        Todos = -1
        Inativo = 0
        Ativo = 1
    End Enum

    Enum TipoProducaoProduto
        ProducaoPropria = 1
        ProducaoTerceiro = 2
    End Enum

    Public Enum TipoProduto

        ''' <summary>
        ''' 0-Selecione
        ''' </summary>
        Selecione = 0

        ''' <summary>
        ''' 1-Produto para Revenda
        ''' </summary>
        ProdutoParaRevenda = 1

        ''' <summary>
        ''' 2-Serviço
        ''' </summary>
        Servico = 2

        ''' <summary>
        ''' 3-Produto para Consumo
        ''' </summary>
        ProdutoParaConsumo = 3

        ''' <summary>
        ''' 4-Insumo
        ''' </summary>
        Insumo = 4

        ''' <summary>
        ''' 5-Insumo para Revenda
        ''' </summary>
        InsumoRevenda = 5

        ' Other names the code gives to these types (the same types 1 and 3 NotaSaidaBP.11 tests).
        ProdutoMercadoria = ProdutoParaRevenda
        ProdutoNaoVendavel = ProdutoParaConsumo

    End Enum

    ''' <summary>
    ''' Nenhum is 5, not 0. An unset value (0) matches no member, and "do nothing" has to be
    ''' assigned explicitly.
    ''' </summary>
    Public Enum NoAndamentoTarefaIdentificacaoRFIDAutomacao

        IncluirIdentificacaoNaAutomacao = 1

        IncluirIdentificacaoNaListaNegra = 2

        ExcluirIdentificacaoNaAutomacao = 3

        ExcluirIdentificacaoDaListaNegra = 4

        ''' <summary>
        ''' 5-Nada Fazer
        ''' </summary>
        Nenhum = 5

        SolicitadoParaInclusaoCartaoListaNegra = IncluirIdentificacaoNaListaNegra

    End Enum


    Enum NoTipoCupom
        ADefinir = 0
        Cliente = 1
        Cozinha = 2
    End Enum

    Enum NoAndamentoEntrega


        ''' <summary>
        ''' 01-Registrado
        ''' </summary>
        Registrado = 1

        ''' <summary>
        ''' 02-Em Producao
        ''' </summary>
        EmProducao = 2

        ''' <summary>
        ''' 03-Em Trânsito
        ''' </summary>
        EmTransito = 3

        ''' <summary>
        ''' 04-Entregue
        ''' </summary>
        Entregue = 4

    End Enum

    Enum NoAndamentoPosSitef


        ''' <summary>
        ''' 01-Autenticação
        ''' </summary>
        Autenticacao = 1

        ''' <summary>
        ''' 02-Bico
        ''' </summary>
        Bico = 2

        ''' <summary>
        ''' 03-Abastecimento
        ''' </summary>
        Abastecimento = 3

        ''' <summary>
        ''' 04-Recebimento
        ''' </summary>
        Recebimento = 4

        ''' <summary>
        ''' Seção de Abastecimento demorado.
        ''' </summary>
        PreAbastecimento = 5

    End Enum


    ''' <summary>
    ''' Values and names match NoSituacaoDesbloqueioDoBico one to one.
    ''' </summary>
    Public Enum NoSituacaoLiberacaoBico

        ''' <summary>
        ''' 01 Aguardando Abastecimento:
        ''' </summary>
        AguardandoAbastecimento = 1

        ''' <summary>
        ''' 2-Bico Abastecido.
        ''' </summary>
        Abastecido = 2

        ''' <summary>
        ''' 3-Cancelado
        ''' </summary>
        Cancelado = 3
    End Enum

    Public Enum NoSituacaoDesbloqueioDoBico

        ''' <summary>
        ''' 01 Aguardando Abastecimento:
        ''' </summary>
        AguardandoAbastecimento = 1

        ''' <summary>
        ''' 2-Bico Abastecido.
        ''' </summary>
        Abastecido = 2

        ''' <summary>
        ''' 3-Cancelado
        ''' </summary>
        Cancelado = 3
    End Enum
    Enum NoAndamento
        Pendente = 1
        Negado = 2
        autorizado = 3
        Cancelado = 4
        Confirmado = 5
    End Enum

    ''' <summary>
    ''' Seção de informar qual tipo de evalor
    ''' </summary>
    Enum EstadoChequeTroco
        Indefinido = 0
        DevolvidoPeloCaixa = 1
        Gerado = 2
        FeitoSuprimento = 3
        EntregueComoTrocoAoCliente = 4
        RecebidoDeVoltaDoCliente = 5

    End Enum

    ''' <summary>
    ''' Versão 3.6.0. 
    ''' Origem de registro
    ''' </summary>
    Enum NoTipoIdentificacaoRfid


        ''' <summary>
        ''' 1-Frentista
        ''' </summary>
        Frentista = 1

        ''' <summary>
        ''' 2-Cliente Fidelidade
        ''' </summary>
        ClienteFidelidade = 2

        ''' <summary>
        ''' 3-Afericao
        ''' </summary>
        Afericao = 3

        ''' <summary>
        ''' 98-A definir
        ''' </summary>
        ADefinir = 98

        ''' <summary>
        ''' 99-Excluído
        ''' </summary>
        Excluido = 99

    End Enum


    Enum TipoControleResponsabilidade
        ''' <summary>
        ''' 1-Na Troca de TurnoTrocoDeTurno
        ''' </summary>
        NaTrocaDeTurno = 1

        ''' <summary>
        ''' 2-A Cada Abastecimento
        ''' </summary>
        ACadaAbastecimento = 2
    End Enum


    ''' <summary>
    ''' By their names, values up to 49 are debit entries and 51 to 99 credit entries. 49 and 99 are
    ''' the catch-alls for each side, 50 is unused and 255 falls outside both ranges.
    ''' </summary>
    Enum NoTipoLanCCBancaria

        ''' <summary>
        ''' Cheque
        ''' </summary>
        Cheque = 1

        ''' <summary>
        ''' Impostos
        ''' </summary>
        Impostos = 2

        ''' <summary>
        ''' Iof
        ''' </summary>
        Iof = 3

        ''' <summary>
        ''' Juros
        ''' </summary>
        Juros = 4

        ''' <summary>
        ''' DocEnviado
        ''' </summary>
        DocEnviado = 6

        ''' <summary>
        ''' Taxas
        ''' </summary>
        Taxas = 7

        ''' <summary>
        ''' PgtoTitulos
        ''' </summary>
        PgtoTitulos = 8

        ''' <summary>
        ''' 49-Outros Débitos
        ''' </summary>
        OutrosDebitos = 49

        ''' <summary>
        ''' Deposito
        ''' </summary>
        Deposito = 51

        ''' <summary>
        ''' DocRecebido
        ''' </summary>
        DocRecebido = 52

        ''' <summary>
        ''' 97-Recebimento de Cartao de Credito
        ''' </summary>
        RecebimCartao = 97

        ''' <summary>
        ''' Transferencia
        ''' </summary>
        Transferencia = 98

        ''' <summary>
        ''' 99-Outros Créditos
        ''' </summary>
        OutrosCreditos = 99

        ''' <summary>
        ''' FolhaPgtoCnab
        ''' </summary>
        FolhaPgtoCnab = 255

    End Enum


    ''' <summary>
    ''' Same values as TpImpNfEnum. 1 means no document. The units digit of 11 and 12 matches
    ''' QuandoConsiderarCondEspecialPreco NaVenda 1 and NaFatura 2.
    ''' </summary>
    Enum NoTipoEnvioNF

        ''' <summary>
        ''' 01 - Não emite nota nenhapor nenhuma fase
        ''' </summary>
        Nao = 1

        ''' <summary>
        ''' 11-Nota na Venda no PDV e Gerencial
        ''' </summary>
        NaVenda = 11

        ''' <summary>
        '''12 Nota na Fatura no PDV e Gerencial
        ''' </summary>
        NaFatura = 12

    End Enum


    ''' <summary>
    ''' TotasVias 3 equals NFCeViaCliente 1 Or NFCeViaCozinha 2.
    ''' </summary>
    Enum NoTipoImpresso

        NFCeViaCliente = 1

        NFCeViaCozinha = 2

        TotasVias = 3
    End Enum

    Enum Propriedade

        ''' <summary>
        ''' 1-Próprio
        ''' </summary>
        Propria = 1

        ''' <summary>
        ''' 2-Terceiro
        ''' </summary>
        Terceiro = 2

    End Enum


    Enum NoSituacaoBoleto

        ''' <summary>
        ''' 01-Digitada
        ''' </summary>
        Digitada = 1


        ''' <summary>
        ''' 02-Gerado Remessa
        ''' </summary>
        GeradoRemessa = 2


        ''' <summary>
        ''' 03-Impressa
        ''' </summary>
        Impressa = 3

    End Enum


    ''' <summary>
    ''' Descrição do tipo de NFe que vai ser emitida
    ''' </summary>
    Enum TipoEmissao


        ''' <summary>
        ''' Normal
        ''' </summary>
        Normal = 1

        ''' <summary>
        ''' Contingência
        ''' </summary>
        Contigencia = 2
    End Enum

    Enum CTe
        TransporteDeCargas = 1
        OutrosServiços = 2
    End Enum

    ''' <summary>
    ''' 0 to 5 are NF-e states, 6 to 11 are NFC-e states and 12 stands alone. The NFC-e codes are
    ''' not the NF-e codes plus a fixed offset. "A enviar" goes 0 to 6 and "a imprimir" 1 to 7, but
    ''' "impressa" goes 4 to 8, "cancelada" 2 to 9 and "inutilizada" 5 to 10. Map between them by
    ''' name.
    ''' </summary>
    Enum StatusNFE

        ''' <summary>
        ''' A enviar
        ''' </summary>
        StatusNfeAEnviar = 0

        ''' <summary>
        ''' Aguardando impressao
        ''' </summary>
        StatusNfeValidadaAImprimir = 1

        ''' <summary>
        ''' Enfeita Cancelada
        ''' </summary>
        StatusNfeCancelada = 2

        ''' <summary>
        ''' Enfeita Denegada
        ''' </summary>
        StatusNfeDenegada = 3

        ''' <summary>
        ''' Impressa
        ''' </summary>
        StatusNfeValidadaImpressa = 4

        ''' <summary>
        ''' Enfeita inutilizada
        ''' </summary>
        StatusNfeInutilizada = 5

        ''' <summary>
        ''' NFCe-A enviar
        ''' </summary>
        StatusNFCeAEnviar = 6

        ''' <summary>
        ''' NFCe-Aguardando impressao
        ''' </summary>
        StatusNFCeValidadaAImprimir = 7

        ''' <summary>
        ''' Nfce-Validada impressa
        ''' </summary>
        StatusNFCeValidadaImpressa = 8


        ''' <summary>
        ''' NFCe-Cancelada 
        ''' </summary>
        StatusNFCeCancelada = 9

        ''' <summary>
        ''' Enfeita inutilizada
        ''' </summary>
        StatusNFCeInutilizada = 10

        ''' <summary>
        ''' NFCe-Enviada no PDV mas sem resposta
        ''' </summary>
        StatusNfceTentativaDeEnvioSemReposta = 11

        ''' <summary>
        ''' Enfeita Validada
        ''' </summary>
        StatusValidada = 12

        ' Other names the NF-e, NFC-e and MDF-e code gives to these states.
        Nenhum = StatusNfeAEnviar
        Indefinido = StatusNfeAEnviar
        NaoGerado = StatusNfeAEnviar
        Autorizado = StatusNfeValidadaAImprimir
        Autorizada = StatusNfeValidadaAImprimir
        NFeAutorizada = StatusNfeValidadaAImprimir
        Emitido = StatusNfeValidadaAImprimir
        Cancelado = StatusNfeCancelada
        Cancelada = StatusNfeCancelada
        NFeCancelada = StatusNfeCancelada
        Denegado = StatusNfeDenegada
        Denegada = StatusNfeDenegada
        DenegadaConting = StatusNfeDenegada
        Impresso = StatusNfeValidadaImpressa
        DanfeImpresso = StatusNfeValidadaImpressa
        Geradaodanfe = StatusNfeValidadaImpressa
        Inutilizado = StatusNfeInutilizada
        Inutilizada = StatusNfeInutilizada
        NotaInutilizada = StatusNfeInutilizada
        Normal = StatusNFCeAEnviar
        PendenteDeEnvioSefaz = StatusNFCeAEnviar
        CanceladaPorSubstituicao = 13
        Rejeitado = 14
        Encerrado = 15
        ErroValidacaoSchema = 16

    End Enum

    ''' <summary>
    ''' 0 to 5 follow the same numbering as the NF-e states of StatusNFE: to send, sent not printed,
    ''' cancelled, denied, printed, inutilizada. Encerrada 6 has no NF-e counterpart, because 6 in
    ''' StatusNFE is an NFC-e state.
    ''' </summary>
    Public Enum StatusMDFe
        ''' <summary>
        ''' 0-A enviar
        ''' </summary>
        Aenviar = 0

        ''' <summary>
        ''' 1-Não Impressa
        ''' </summary>
        EnviadoNaoImpresso = 1

        ''' <summary>
        ''' 2-Cancelada
        ''' </summary>
        Cancelada = 2

        ''' <summary>
        ''' 3-Denegada
        ''' </summary>
        Denegada = 3

        ''' <summary>
        ''' 4-Aguardando impressao
        ''' </summary>
        EnviadoEImpresso = 4

        ''' <summary>
        ''' 5-Enfeita inutilizada
        ''' </summary>
        Inutilizada = 5

        ''' <summary>
        ''' 6-Encerrada
        ''' </summary>
        Encerrada = 6

    End Enum

    Enum TipoFaturamento
        PorDiaDaSemana = 1
        PorDiaDoMes = 2
        PrazoFixo = 3
    End Enum

    Enum NoGrupoTipoRecebimento


        ''' <summary>
        ''' 01-Carta_Frete
        ''' </summary>
        CartaFrete = 1
        ''' <summary>
        ''' 02-Cartão de Credito
        ''' </summary>
        CartaoDeCredito = 2
        ''' <summary>
        ''' 03-Cartão Debito
        ''' </summary>
        CartaoDeDebito = 3
        ''' <summary>
        ''' 04-Cheques a prazo
        ''' </summary>
        ChequeAPrazo = 4
        ''' <summary>
        ''' 05-Cheque a vista
        ''' </summary>
        ChequeAVista = 5
        ''' <summary>
        ''' 06-Moedas
        ''' </summary>
        Moeda = 6
        ''' <summary>
        ''' 07-Outros_Recebimentos
        ''' </summary>
        OutrosRecebimentos = 7
        ''' <summary>
        ''' 08-Vale
        ''' </summary>
        Vale = 8

        ''' <summary>
        ''' Cash is 9 in this group list, 5 in NoTipoRecebimento and 1 in NoTipoPagamentoNfC. The
        ''' three codes are not interchangeable.
        ''' </summary>
        Dinheiro = 9
    End Enum

    Enum TipoEmitente

        PrestadorServicoDeTransporte = 1

        TransportadorCargaPropria = 2

    End Enum

    ''' <summary>
    ''' No member has an explicit value, so M3 is 0, KG 1, TON 2, UNIDADE 3, LITROS 4 and MMBTU 5
    ''' purely by position. KG and TON therefore share their numbers with UnidadeDeMedidaDoPeso.
    ''' Adding or moving a member renumbers saved rows.
    ''' </summary>
    Enum UnidadeMedidaCTe

        ''' <summary>
        ''' 00-M3 
        ''' </summary>
        M3

        ''' <summary>
        ''' 01-KG
        ''' </summary>
        KG

        ''' <summary>
        ''' 02-TON
        ''' </summary>
        TON

        ''' <summary>
        ''' 03-UNIDADE
        ''' </summary>
        UNIDADE

        ''' <summary>
        ''' 04-LITROS
        ''' </summary>
        LITROS

        ''' <summary>
        ''' 05-MMBTU
        ''' </summary>
        MMBTU
    End Enum

    Enum TipoMedidaCTe

        ''' <summary>
        ''' 01-PesoBruto
        ''' </summary>
        PesoBruto = 1


        ''' <summary>
        ''' 02-PesoDeclarado
        ''' </summary>
        PesoDeclarado = 2


        ''' <summary>
        ''' 03-PesoAferido
        ''' </summary>
        PesoAferido = 3


        ''' <summary>
        ''' 04-Peso Base de Calculo
        ''' </summary>
        PesoBaseDeCalculo = 4


        ''' <summary>
        ''' 05-Litragem
        ''' </summary>
        Litragem = 5


        ''' <summary>
        ''' '06-Caixas
        ''' </summary>
        Caixas = 6


    End Enum

    ''' <summary>
    ''' Selecione is 0 and every later member counts up from it by position, so GranelSolido is 1
    ''' and PerigosaCargaGeral is 11. The numbers in the summaries hold only while the declaration
    ''' order stays as it is.
    ''' </summary>
    Enum TipoCarga

        ''' <summary>
        ''' 0-Nenhum
        ''' </summary>
        Selecione = 0

        ''' <summary>
        ''' 1-GRANELSOLIDO
        ''' </summary>
        GranelSolido

        ''' <summary>
        ''' 2-GRANELLIQUIDO
        ''' </summary>
        GranelLiquido

        ''' <summary>
        ''' 3-FRIGORIFICADA
        ''' </summary>
        Frigorificada

        ''' <summary>
        ''' 4-CONTEINERIZADA
        ''' </summary>
        Conteinerizada

        ''' <summary>
        ''' 5-CARGAGERAL
        ''' </summary>
        CargaGeral

        ''' <summary>
        ''' 6-NEOGRANEL
        ''' </summary>
        Neogranel

        ''' <summary>
        ''' 7-PERIGOSA_GRANELSOLIDO
        ''' </summary>
        PerigosaGranelSolido

        ''' <summary>
        ''' 8-PERIGOSA_GRANELLIQUIDO
        ''' </summary>
        PerigosaGranelLiquido

        ''' <summary>
        ''' 9-PERIGOSA_CARGAFRIGORIFICADA
        ''' </summary>
        PerigosaCargaFrigorificada

        ''' <summary>
        ''' 10-PERIGOSA_CARGACONTEINERIZADA
        ''' </summary>
        PerigosaCargaConteinerizada

        ''' <summary>
        ''' 11-PERIGOSA_CARGAGERAL
        ''' </summary>
        PerigosaCargaGeral

    End Enum

    Enum UnidadeDeMedidaDoPeso

        ''' <summary>
        ''' 01-Quilograma.
        ''' </summary>
        KG = 1

        ''' <summary>
        ''' KG 1 and TON 2 equal the implicit values of those names in UnidadeMedidaCTe.
        ''' </summary>
        TON = 2
    End Enum

    Enum TipoDeCarroceria

        ''' <summary>
        ''' 00-NAO_APLICAVEL
        ''' </summary>
        NaoAplicavel = 0

        ''' <summary>
        ''' 01-Aberta
        ''' </summary>
        Aberta = 1

        ''' <summary>
        ''' FECHADABAU
        ''' </summary>
        FechadaBau = 2

        ''' <summary>
        ''' GRANELERA
        ''' </summary>
        Granelera = 3

        ''' <summary>
        ''' PORTACONTAINER
        ''' </summary>
        PortaContainer = 4

        ''' <summary>
        ''' SIDER
        ''' </summary>
        Sider = 5


    End Enum


    Enum TipoRodado

        ''' <summary>
        ''' 01-Truck
        ''' </summary>
        Truck = 1


        ''' <summary>
        ''' 02- Toco
        ''' </summary>
        Toco = 2


        ''' <summary>
        ''' 03-Cavalo Mecanico
        ''' </summary>
        CavaloMecanico = 3

        ''' <summary>
        ''' 04-Van
        ''' </summary>
        VAN = 4


        ''' <summary>
        ''' 05-Utilitário
        ''' </summary>
        Utilitário = 5

        ''' <summary>
        ''' 06-Outros
        ''' </summary>
        Outros = 6


    End Enum

    ''' <summary>
    ''' Normal is 0, so an unset field reads as a normal CT-e.
    ''' </summary>
    Enum TipoCTe

        ''' <summary>
        ''' 0-Normal
        ''' </summary>
        Normal = 0

        ''' <summary>
        ''' 1-ComplementoDeValores
        ''' </summary>
        ComplementoDeValores = 1

        ''' <summary>
        ''' 2-Anulacao
        ''' </summary>
        Anulacao = 2

        ''' <summary>
        ''' 3-Substituto
        ''' </summary>
        Substituto = 3

    End Enum

    ''' <summary>
    ''' 2, 3 and 6 are not defined, and there is no 0.
    ''' </summary>
    Enum TipoEmissaoCTe
        ''' <summary>
        ''' 1-Normal
        ''' </summary>
        Normal = 1

        ''' <summary>
        ''' 4-EPECPelaSVC
        ''' </summary>
        EPECPelaSVC = 4

        ''' <summary>
        ''' 5-ContingenciaFSDA
        ''' </summary>
        ContingenciaFSDA = 5

        ''' <summary>
        ''' 7-AutorizacaoPelaSVCRS
        ''' </summary>
        AutorizacaoPelaSVCRS = 7

        ''' <summary>
        ''' 8-AutorizacaoPelaSVCSP
        ''' </summary>
        AutorizacaoPelaSVCSP = 8

    End Enum


    ''' <summary>
    ''' Niveis Do acesso do Sistema Brivilio
    ''' </summary>
    Enum NivelDeAcesso
        ''' <summary>
        ''' 1-Restrito
        ''' </summary>
        Restrito = 1
        ''' <summary>
        ''' 2-Completo 
        ''' </summary>
        Completo = 2
    End Enum


    ''' <summary>
    ''' 1 and 2 match ModoControleVendaCartao. VendaComTefEconciliacao 3 exists only here.
    ''' </summary>
    Enum ModoDeVendaControleCartao
        ''' <summary>
        ''' '01-FaturamentoVendaCartao - Considera que o valor dos cartões devorido é zero
        ''' </summary>
        FaturamentoVendaCartao = 1
        ''' <summary>
        ''' '02-InclusaoFechamentoCartao - Considera que o valor dos cartões devorido é igual aos cartões passados para recebiveis
        ''' </summary>
        InclusaoFechamentoCartao = 2
        ''' <summary>
        ''' 03-VendaComTefEconciliacao
        ''' </summary>
        VendaComTefEconciliacao = 3
    End Enum


    Enum SituacaoVendaCartao
        ''' <summary>
        ''' '00-Não Faturados
        ''' </summary>
        NaoFaturados = 0
        ''' <summary>
        ''' 01-Faturados
        ''' </summary>
        Faturados = 1
    End Enum


    Enum ModoControleFornecimento
        ''' <summary>
        ''' '01-Quantidade de produto no mês
        ''' </summary>
        QuantidadeDeProdutoNoMes = 1

    End Enum


    ''' <summary>
    ''' Modo Do controle de vendas
    ''' </summary>
    Enum ModoControleVendaCartao
        ''' <summary>
        ''' '01-Faturado o valo da Venda Cartão
        ''' </summary>
        FaturamentoVendaCartao = 1

        ''' <summary>
        ''' '02-Incluido o valo do fechmaneto do cartão
        ''' </summary>
        InclusaoFechamentoCartao = 2
    End Enum


#Region "Propriedaes de Ajustes EDI"


    Enum NoTipoPesquisaEDI
        ''' <summary>
        ''' '01-ComprovanteVenda
        ''' </summary>
        ComprovanteVenda = 1
        ''' <summary>
        ''' '02-Ajuste de Pagamento
        ''' </summary>
        Ajustes = 2

    End Enum


    ''' <summary>
    ''' 7 is unused, and TaxaMovelGPRS 511 sits far outside 1 to 8.
    ''' </summary>
    Enum NoTipoAjusteEDI
        ''' <summary>
        ''' Acerto
        ''' </summary>
        Acerto = 1

        ''' <summary>
        ''' Bloqueio
        ''' </summary>
        Bloqueio = 2

        ''' <summary>
        ''' Cancelamento
        ''' </summary>
        Cancelamento = 3

        ''' <summary>
        ''' 4-Cobranca 
        ''' </summary>
        Cobranca = 4

        ''' <summary>
        ''' Chargeback - Refere se a chargeback é uma devolução de transação.
        ''' </summary>
        Chargeback = 5

        ''' <summary>
        ''' JurosAntecipacao
        ''' </summary>
        JurosAntecipacao = 6

        ''' <summary>
        ''' 8-NaoCadastrado
        ''' </summary>
        NaoCadastrado = 8

        ''' <summary>
        ''' Propriedade usada para cobrar taxamovel
        ''' </summary>
        TaxaMovelGPRS = 511

    End Enum


#End Region


#Region "Propriedaes de Extratos"

    ''' <summary>
    ''' 6 to 8 are unused, and Outros is 9.
    ''' </summary>
    Enum NoTipoExtrato


        ''' <summary>
        ''' 1-Venda
        ''' </summary>
        Venda = 1


        ''' <summary>
        ''' 2-Recebimento Normal
        ''' </summary>
        RecebimentoNormal = 2
        ''' <summary>
        ''' 3-RecebimentoAntecipacao
        ''' </summary>
        RecebimentoAntecipacao = 3

        ''' <summary>
        ''' 4-Informação de saldo em Aberto
        ''' </summary>
        InformacaoSaldoEmAberto = 4

        ''' <summary>
        ''' 5-Ajuste
        ''' </summary>
        Ajuste = 5

        ''' <summary>
        ''' 9-Outros
        ''' </summary>
        Outros = 9

    End Enum


#End Region

    Enum TipoCooperado
        ''' <summary>
        ''' 01-Nota do Cooperado.
        ''' </summary>
        NotaCooperado = 1
        ''' <summary>
        ''' 02-Mensalidade.
        ''' </summary>
        Mensalidade = 2
    End Enum

    ''' <summary>
    ''' Same values as OrigemContaAReceber. TipoDocumentoDebito and OrigemRecebimento also use 10
    ''' and 20.
    ''' </summary>
    Enum Origem
        ''' <summary>
        ''' 10-Venda a crédito(Venda à pagar, antecipada ou venda a crédito) 
        ''' </summary>
        VendaACredito = 10
        ''' <summary>
        ''' 20-Terminar ou acertar
        ''' </summary>
        VendaAcertada = 20

    End Enum


    Enum OrigemContaAReceber
        ''' <summary>
        ''' 10-Venda a crédito(Venda à pagar, antecipada ou venda a crédito) 
        ''' </summary>
        VendaACredito = 10
        ''' <summary>
        ''' 20-Terminar ou acertar
        ''' </summary>
        VendaAcertada = 20
    End Enum

    Enum OrigemAbastecimento
        ''' <summary>
        ''' 1-Automação
        ''' </summary>
        Automacao = 1
        ''' <summary>
        ''' 2-Gerado por diferença
        ''' </summary>
        GeradoPorDiferenca = 2
        ''' <summary>
        ''' 3-Digitado
        ''' </summary>
        Digitado = 3
        ''' <summary>
        ''' 4-Identificação do remanescente
        ''' </summary>
        Remanescente = 4
    End Enum

    Enum TipoEventoFolhaDePagamento

        ''' <summary>
        ''' 1-Despesa
        ''' </summary>
        Despesa = 1

        ''' <summary>
        ''' 2-Recebimento de Conta
        ''' </summary>
        RecebimentoDeConta = 2

        ''' <summary>
        ''' 3-Estorno de Despesa
        ''' </summary>
        EstornoDeDespesa = 3

        ''' <summary>
        ''' 4-Diferenca de Caixa
        ''' </summary>
        DiferencaDeCaixa = 4

    End Enum

    ''' <summary>
    ''' Situações de interfaces que possam estar presentes no fátio de dados da Brivilio.
    ''' </summary>
    Public Enum TipoInterface
        Posto = 1
        PostoGaragem = 2
        Fazenda = 3
        Transportadora = 4
        Conveniencia = 5
    End Enum

    Enum NoTipoTarefa


        ''' <summary>
        ''' Colocar Cliente para emitir NFCe OffLine
        ''' </summary>
        ColocarClienteParaEmitirNFCeOffLine = 1

        ''' <summary>
        ''' Colocar Cliente para emitir NFCe OnLine
        ''' </summary>
        ColocarClienteParaEmitirNFCeOnLine = 2
    End Enum

    ''' <summary>
    ''' Pendente is 0, so an unset status reads as pending.
    ''' </summary>
    Enum SituacaoMensagemModuloSistema
        ''' <summary>
        ''' 0-Pendente
        ''' </summary>
        Pendente = 0
        ''' <summary>
        ''' 1-Concluído
        ''' </summary>
        Concluido = 1
    End Enum

    ''' <summary>
    ''' Codes match TipoMovimentoKardex (0, 10 to 14, 20, 21, 23 to 25), which also has 15, 16 and
    ''' 26. A tens digit of 1 means entry and 2 means exit. Transfer and adjustment entries pair
    ''' with their exits by adding 10: 13 and 23, 14 and 24, and in TipoMovimentoKardex also 16 and
    ''' 26. 22 is unused in both.
    ''' </summary>
    Enum NoTipoKardex

        TipoKardexInvalido = 0
        ''' <summary>
        ''' 10-Entrada de Compras
        ''' </summary>
        EntradaCompras = 10

        ''' <summary>
        ''' 11-Sobras
        ''' </summary>
        Sobras = 11
        ''' <summary>
        ''' 12-Devolucao de Vendas
        ''' </summary>
        EntradaDevVendas = 12
        ''' <summary>
        ''' 13-Transferencia de Embalagem Entre Produtos (Envase) - Entrada
        ''' </summary>
        EntradaTransfEmbalagem = 13

        ''' <summary>
        ''' 14-Ajuste de diferenca de cadastro Kardex x LMC x Produtos - Entrada
        ''' </summary>
        AjusteEntradaKardexLmc = 14

        SaidaVendas = 20
        Perdas = 21
        SaidaTransfEmbalagem = 23
        AjusteSaidaKardexLmc = 24
        SaidaDevolucao = 25

    End Enum


    Enum NoTipoIntegracao

        ''' <summary>
        ''' 1-Sistema Siscom
        ''' </summary>
        SistemaSiscom = 1

    End Enum

    Enum SituacaoDoCredito

        ''' <summary>
        ''' 1-A DEFINIR
        ''' </summary>
        ADefinir = 1

        ''' <summary>
        ''' 2-LIBERADO
        ''' </summary>
        Liberado = 2

        ''' <summary>
        ''' 3-BLOQUEADO
        ''' </summary>
        Bloqueado = 3

        ''' <summary>
        ''' 4-CANCELADO
        ''' </summary>
        Cancelado = 4

        ''' <summary>
        ''' 5-INSOLVENTE
        ''' </summary>
        Insolvente = 5

    End Enum

    Enum NoTipoConexao

        ''' <summary>
        ''' 0-Selecione
        ''' </summary>
        Selecione = 0

        ''' <summary>
        ''' 1-Dispositivo
        ''' </summary>
        Dispositivo = 1

        ''' <summary>
        ''' Usuario Externo
        ''' </summary>
        UsuarioExterno = 2

    End Enum

    Enum TipoTotalProdutos
        ValorLiquido = 1
        ValorBruto = 2
        ComIcms = 3
        SemIcms = 4
    End Enum


    Enum NoTipoContaFidelidade

        ''' <summary>
        ''' 1-Cliente.
        ''' </summary>
        Cliente = 1

        ''' <summary>
        ''' 2-Veículo.
        ''' </summary>
        Veiculo = 2

    End Enum


#Region " Tipos de Lançamento no Caixa "

    Enum TipoLancamento

        '- Credito
        TipoLancamentoCredito = 1
        '- Debito
        TipoLancamentoDebito = 2

    End Enum

#End Region

    ''' <summary>
    ''' Tipo situacao administrativa
    ''' </summary>
    Enum OperacaoNotaSaida
        OperacaoIndefinida = 0
        OperacaoVendaComercializacao = 10
        OperacaoVendaImobilizado = 11
        OperacaoTransferenciaEntreFilial = 12
        OperacaoPerdaVendaOuDeterioracao = 13
        OperacaoDevolucaoCompras = 30
        OperacaoDevolucaoComodato = 31
        OperacaoDevolucaoMercParaDemo = 32
        OperacaoDevolucaoRemessaGarantia = 33
        OperacaoDevolucaoConsignacao = 34
        OperacaoNotaComplementar = 35
        OperacaoNotaAjuste = 36
        OperacaoBonificacaoDoacaoOuBrinde = 81
        OperacaoOutrasSaidas = 90
        OperacaoNotaCupom = 91
        OperacaoRemessaConserto = 92
        OperacaoReclamacaoGarantia = 93
        OperacaoVendaEntregaFutura = 94
        OperacaoRemessaConsignacao = 95
        OperacaoRestituicaoDeIcmsSTAspectoQuantitativo = 96
        OperacaoComplementoDeIcmsSTAspectoQuantitativo = 97
        OperacaoRetornoDeMercadoria = 98
        OperacaoSubstituicaoEmGarantia = 99
        OperacaoComodato = 100
    End Enum

    ''' <summary>
    ''' Classificação do Produto
    ''' </summary>
    Enum OperacaoNotaItemEntrada
        Escolha = 0
        CompraParaRevenda = 10
        BonificacaoDoacaoOuBrinde = 20
        RemessaDeBemPorComodato = 21
        MercadoriaParaDemonstracao = 32
        CompraParaConsumo = 40
        CompraDeAtivoImobilizado = 41
        TrocaDeMercadoria = 50
        MaterialParaPromocaoVenda = 90
        RetornoDeRemessaConserto = 93
        CompraParaEntregaFutura = 94
        RestituicaoDeIcmsSTAspectoQuantitativo = 96
        ComplementoDeIcmsSTAspectoQuantitativo = 97
        DevolucaoDeVenda = 98

    End Enum


#Region "Tipos de estados "

    Enum Situacao
        Inativo = 0
        Ativo = 1
    End Enum

#End Region

    ''' <summary>
    ''' There is no 0, so an unset field is no tax regime.
    ''' </summary>
    Enum NoOpcaoTributacaoReceitaFederal

        ''' <summary>
        ''' 1-Simples Nacional
        ''' </summary>
        SimplesNacional = 1

        ''' <summary>
        ''' 2-Simples Nacional e Excesso
        ''' </summary>
        SimplesNacionalExcesso = 2

        ''' <summary>
        ''' 3-Regime Normal (Lucro Presumido ou Real)
        ''' </summary>
        Normal = 3

        ''' <summary>
        ''' 4-Lucro Presumido
        ''' </summary>
        PRESUMIDO = 4

    End Enum

#Region "Descrição dos Tipos de Canal de Captura "


    ''' <summary>
    ''' Tipo de Vendas Individual
    ''' </summary>
    Enum NoTipoCaptura

        ''' <summary>
        ''' 0-NAO_CADASTRADA,
        ''' </summary>
        NaoCadastrada = 0

        ''' <summary>
        ''' 01-POS - Point of Sale (Equipamento terminal de computador), normalmente neste contexto POS refere-se ao@ caixa automático ou equipamento para captura das transações de cartões de crédito, de débito ou de cartões de lojas.
        ''' </summary>
        POS

        ''' <summary>
        ''' 02-PDV = Ponto de Venda, aplicativo de software normalmente instalado e rodando em um computador.
        ''' </summary>
        PDV

        ''' <summary>
        ''' 03-ECOMMERCE = Captura de transação originada via Internet
        ''' </summary>
        Ecommece = 3

        ''' <summary>
        ''' 04-EDI = Clientes que possuem aplicação específica para comunicar com Cielo.
        ''' </summary>
        Edi = 4

        ''' <summary>
        ''' 05-ADPBSP = recebimento de transações da ADP São Paulo
        ''' </summary>
        ADPBSP = 5

        ''' <summary>
        ''' 06-MANUAL = Captura de transações manuais (normalmente com a utilização de FAX) mandada via Cielo Web.
        ''' </summary>
        Manual = 6

        ''' <summary>
        ''' 07-URA/CVA = Unidade de Resposta Audível/Cartão de Crédito Virtual por Telefone
        ''' </summary>
        URACVA = 7

        ''' <summary>
        ''' 08-MOBILE = Captura de transação efetuada por Smartphones
        ''' </summary>
        Mobile = 8

        ''' <summary>
        ''' 09-MOEDEIRO_ELETRONICO representa moedeiro eletrônico
        ''' </summary>
        MoedeiroEletronico = 9

        ''' <summary>
        ''' 10-NÃO UTILIZAR (uso futuro)
        ''' </summary>
        TransacaoOffline = 10


        ''' <summary>
        ''' 11-INTERNET = Utilizado somente para clientes CIELO Web EDI via Internet
        ''' </summary>
        Internet = 11

        ''' <summary>
        ''' 12-LeitorTrilha = Leitor de Trilha acoplado ao ponto de venda
        ''' </summary>
        LeitorTrilha = 12

        ''' <summary>
        ''' 13 - TEF = NÃO UTILIZAR (uso futuro)
        ''' </summary>
        TEF = 13

        ''' <summary>
        ''' 14-NÃO UTILIZAR (uso futuro)
        ''' </summary>
        BatchFile = 14

    End Enum
#End Region

#Region " Tipos de Recebimentos "


    ''' <summary>
    ''' The 240 and 400 in the names are record widths in characters, not the codes stored here.
    ''' CNAB240 is 1 and CNAB400 is 2.
    ''' </summary>
    Enum TipoArquivoRemessaERetorno

        ''' <summary>
        ''' 0-Nao Definido
        ''' </summary>
        NaoDefinido = 0

        ''' <summary>
        ''' 1-CNAB240
        ''' </summary>
        CNAB240 = 1

        ''' <summary>
        ''' 2-CNAB400
        ''' </summary>
        CNAB400 = 2

        ''' <summary>
        ''' 3-CBR643
        ''' </summary>
        CBR643 = 3

        ''' <summary>
        ''' 4-GNRE
        ''' </summary>
        GNRE = 4

    End Enum

    ''' <summary>
    ''' Tipo de recebimento para contas a receber.
    ''' </summary>
    Enum NoTipoRecebimento


        ''' <summary>
        ''' 3-Crédito_Bancario
        ''' </summary>
        CreditoBancario = 3


        ''' <summary>
        ''' 5-Dinheiro
        ''' </summary>
        Dinheiro = 5


        ''' <summary>
        ''' The same integrations carry other numbers in NoModoAutorizacaoRecebimento: PostoAki 11,
        ''' SITEFCarteiraDigital 10, SAGE 9, Cashbackbeblue 8. No fixed offset links them to 193 to
        ''' 199, so map by name.
        ''' </summary>
        PostoAki = 193

        ''' <summary>
        ''' 194-Sitef Carteira Digital
        ''' </summary>
        SitefCarteiraDigital = 194

        ''' <summary>
        ''' 195-Sage
        ''' </summary>
        SAGE = 195

        SitefCombustivel = 196

        Sitef = 197


        CashbackBeblue = 198


        ProgramaLitrus = 199


    End Enum

#End Region


#Region " Tipo de Recebimento Aceito pela autorizadora "


    Enum NoTipoRecebimentoAceito

        Debito = 1

        Credito = 2

        Todos = 9


    End Enum

#End Region


    ''' <summary>
    ''' Same 1 and 2 as TipoCartao, but without the 0 that TipoCartao uses for Selecione.
    ''' </summary>
    Enum TipoBandeiraCartao

        Debito = 1

        Credito = 2


    End Enum


    ''' <summary>
    ''' 6 to 9, 14 and 16 to 89 are not defined here.
    ''' </summary>
    Enum NoTipoPagamentoNfC

        ''' <summary>
        ''' 1-Dinheiro
        ''' </summary>
        Dinheiro = 1


        ''' <summary>
        ''' 2-Cheque
        ''' </summary>
        Cheque = 2


        ''' <summary>
        '''  3-Cartão de Crédito
        ''' </summary>
        CartaoCredito = 3


        ''' <summary>
        '''  4-Cartão de Débito
        ''' </summary>
        CartaoDebito = 4

        ''' <summary>
        '''  5-Credito Loja
        ''' </summary>
        CreditoLoja = 5


        ''' <summary>
        '''  10-Vale-Alimentacao
        ''' </summary>
        ValeAlimentacao = 10

        ''' <summary>
        '''  11-Vale-Refeicao
        ''' </summary>
        ValeRefeicao = 11

        ''' <summary>
        '''  12-Vale Presente
        ''' </summary>
        ValePresente = 12

        ''' <summary>
        '''  13-Vale Combustivel
        ''' </summary>
        ValeCombustivel = 13


        ''' <summary>
        '''  15-Boleto Bancario
        ''' </summary>
        BoletoBancario = 15

        ''' <summary>
        '''  90-Sem Pagamento
        ''' </summary>
        SemPagamento = 90

        ''' <summary>
        '''  99-Outros
        ''' </summary>
        Outros = 99

        ''' <summary>
        '''  6-Ticket (outros)
        ''' </summary>
        TicketOutros = 6

        ''' <summary>
        '''  7-Cartão (outros)
        ''' </summary>
        CartãoOutros = 7

        ''' <summary>
        '''  16-Depósito Bancário
        ''' </summary>
        DepósitoBancário = 16

        ''' <summary>
        '''  17-Pix
        ''' </summary>
        Pix = 17

        ' Other names the code gives to these values.
        v01Dinheiro = Dinheiro
        v02Cheque = Cheque
        CartaoDeCredito = CartaoCredito
        v03CartaoDeCredito = CartaoCredito
        CartãoCréditioVISA = CartaoCredito
        CartãoCréditioMASTERCARD = CartaoCredito
        CartaoDeDebito = CartaoDebito
        v04CartaoDeDebito = CartaoDebito
        CartãoDébitoVISA = CartaoDebito
        CartãoDébitoMASTERCARD = CartaoDebito
        CréditoLoja = CreditoLoja
        v05CreditoLoja = CreditoLoja
        ValeAlimentação = ValeAlimentacao
        TicketAlimentância = ValeAlimentacao
        TicketVR = ValeRefeicao
        Boleto = BoletoBancario
        v90SemPagamento = SemPagamento
        v99ApresentandoErro = Outros
        ' NotaSaidaBO's map to the NF-e tPag gives 05 for JãPago and 15 for ValeCombustivel.
        JãPago = CreditoLoja
        v15NaoReconhecido = ValeCombustivel
        PagamentoInstantâneoBACEN = Pix

    End Enum


#Region " Propriedades Tributarias do Sistema "

    ''' <summary>
    ''' Selecione is -1, so an uninitialised field holds 0, which is TributadoIntegralmente, not
    ''' Selecione. The defined codes are the even numbers 0, 2, 4, 6 and 8; odd values match no
    ''' member.
    ''' </summary>
    Enum TributacaoICMS

        ''' <summary>
        ''' -1-Selecione ou não selecionado ou não definido.
        ''' </summary>
        Selecione = -1

        ''' <summary>
        ''' 0-Tributação Integralmente.
        ''' </summary>
        TributadoIntegralmente = 0

        ''' <summary>
        ''' 2-Tributação com Redução de Base de Calculo
        ''' </summary>
        TributadoComReducaoBaseC = 2

        ''' <summary>
        ''' 4-Isenta
        ''' </summary>
        Isenta = 4

        ''' <summary>
        ''' 6-Com Cobrança Anterior por Substituição Tributária
        ''' </summary>
        CobradoAnteriormentePorST = 6

        ''' <summary>
        ''' 8-Não Tributada
        ''' </summary>
        NaoTributado = 8

    End Enum

#End Region

#Region " Tipo de Totalizador "

#Region " Tipos de Leiautes das Transações de Cartões Import XML"

    ''' <summary>
    '''  0-Nenhum
    ''' </summary>
    Enum TipoLayOutArqImpConvCartCliente

        '''<summary>
        '''  0-Nenhum
        '''</summary>
        TipoLayOutNENHUM = 0

        ''' <summary>
        ''' 1-Calu 
        ''' </summary>
        TipoLayOutCALU = 1

    End Enum

#End Region

#End Region

#Region " Tipo de Criterio de pontuação "

    Enum NoTipoReferenciaPontuacao

        ''' <summary>
        ''' 01- Quantidade comprada
        ''' </summary>
        QuantidadeComprada = 1

        ''' <summary>
        ''' 02- Valor Recebido
        ''' </summary>
        ValorComprado = 2

    End Enum
#End Region

#Region " Tipos de Escopo Comando Supervisor "

    ''' <summary>
    ''' Scope widens as the value grows: 1 is one item, 2 a group, 3 all products.
    ''' </summary>
    Enum NoEscopo

        ProdutoServiçoEspecifico = 1

        TodosOsProdutosServicosDeUmGrupo = 2

        TodosOsProdutos = 3

    End Enum

#End Region

#Region " Dados do Usuario "


    ''' <summary>
    ''' Same 1 and 2 as TipoControleResponsabilidade.
    ''' </summary>
    Enum NoTipoControleResponsabilidade

        ''' <summary>
        ''' 1-Na troca de Turno
        ''' </summary>
        TrocoDeTurno = 1

        ResponsabilidadePorAbastecimento = 2

    End Enum

#End Region

#Region " Homologação do Fiscal "


#Region " tipoamb from Versão_schema_2004,00a "

    ''' <summary>
    ''' Identificação do Ambiente:
    ''' 1 - Produção,
    ''' 2 - Homologação
    ''' </summary>
    Enum TipoDoAmbiente
        ''' <summary>
        ''' 1 – Produção  
        ''' </summary>
        Producao = 1

        ''' <summary>
        ''' 2 – Homologação
        ''' </summary>
        Homologacao = 2

    End Enum
#End Region

#End Region

    Enum AbastecimentoBaixado
        Nao = 0
        Sim = 1
    End Enum

    Enum AbastecimentoEAfericao
        Nao = 0
        Sim = 1
    End Enum

    ''' <summary>
    ''' CarregandoEdicao is 0, so an unset action reads as loading for edit.
    ''' </summary>
    Enum AcaoMuitos
        CarregandoEdicao = 0
        CarregandoNovo = 1
        Salvar = 2
        Excluir = 3
        NadaFazer = 4
        SalvarMostrarProximo = 5
        SalvarConcluir = 6
        Proximo = 7
        Anterior = 8
        SalvarMostrarProximaAba = 9
        Novo = 10
        Cancelar = 11
    End Enum

    Enum AndamentoDoButton
        Nenhum = 0
        Pause = 1
        ParaBaixo = 2
        ParaCima = 3
    End Enum

    Enum AutomacaoCompativelComPreset
        Nao = 0
        Sim = 1
    End Enum

    Enum CNBA240CodigoDeFinalidadeDaTED
        PagamentoDeImpostosTributosETaxas = 1
        PagamentoConcessionariasServicoPublico = 2
        PagamentoDeDividendos = 3
        PagamentoDeSalarios = 4
        PagamentoDeFornecedores = 5
        PagamentosDeHonorarios = 6
        PagamentoDeAluguelCondominios = 7
        PagamentoDeDuplicatasTitulos = 8
        PagamentoDeMensalidadesEscolares = 9
        CreditoEmConta = 10
        PagamentoACorretoras = 11
        CreditoParaAplicacaoEmClienteDaInstituicaoFinanceiraDestinatariaContaDeInvestimentoMantidaNaSeOrigem = 24
    End Enum

    ''' <summary>
    ''' 14 and 15 are not defined. The list jumps from Outros 13 to 16.
    ''' </summary>
    Enum CNBA240ComplementoDoTipoDeServico
        CreditoEmConta = 1
        PagamentoDeAluguelCondominio = 2
        PagamentoDeDuplicataTitulos = 3
        PagamentoDeDividendos = 4
        PagamentoDeMensalidadeEscolar = 5
        PagamentoDeSalarios = 6
        PagamentoAFornecedores = 7
        OperacoesDeCambiosFundosBolsaDeValores = 8
        RepasseDeArrecadacaoPagamentoDeTributos = 9
        TransferenciaInternacionalemReal = 10
        DOCParaPoupanca = 11
        DOCParaDepositoJudicial = 12
        Outros = 13
        PagamentoDebolsaAuxilio = 16
        RemuneracaoACooperado = 17
        PagamentoDeHonorarios = 18
        PagamentoDePrebendaRemuneracaoAPadresESacerdotes = 19
    End Enum

    Enum CNBA240IndicativoDeFormaDePagamento
        DebitoEmContaCorrente = 1
        DebitoEmprestimoFinanciamento = 2
        DebitoCartaoDeCredito = 3
    End Enum

    Enum CNBA240NoCamaraCentralizadora
        TedStrCip = 18
        DocCompe = 700
    End Enum

    ''' <summary>
    ''' 1 to 11 and 24 carry the same numbers as CNBA240CodigoDeFinalidadeDaTED. 25 and above exist
    ''' only here.
    ''' </summary>
    Enum CNBA240NoFinalidade
        PagamentoDeImpostosTributoseTaxas = 1
        PagamentoConcessionariasServicoPublico = 2
        PagamentoDeDividendos = 3
        PagamentoDeSalarios = 4
        PagamentoDeFornecedores = 5
        PagamentosDeHonorarios = 6
        PagamentoDeAluguelCondominios = 7
        PagamentoDeDuplicatasTitulos = 8
        PagamentoDeMensalidadesEscolares = 9
        CreditoemConta = 10
        PagamentoaCorretoras = 11
        CreditoparaAplicacaoEmElienteDaInstituicaoFinanceiraDestinatariaContadeInvestimentomantidanaiforigem = 24
        CreditoparaaplicacaoEmClienteDaInstituicaoFinanceiradestinatariaContadeInvestimentomantidaemclientedaInstituicaoFinanceiraDeOrigem = 25
        CreditoEmCimantidaNaInstituicaoFinanceiraDestinatariaProvenienteDeInstituicaoFinanceirasemReservasBancarias = 26
        PagamentoDeAcordoExecucaoJudicial = 27
        RetiradaDeRecursosDaContadeInvestimento = 32
        DepositoJudicial = 100
        PensaoAlimenticia = 101
        TransferenciaInternacionalDeReais = 200
        AjustePosicaoMercadoFuturo = 201
        RepasseDeValoresDoBNDES = 202
    End Enum

    ''' <summary>
    ''' Members are declared out of numeric order (30 and 31 follow 43; 11 comes last). Check every
    ''' value before adding one, because a duplicate compiles silently.
    ''' </summary>
    Enum CNBA240NoFormaLancamento
        CreditoEmContaCorrente = 1
        DOC = 3
        CreditoEmContaPoupança = 5
        TEDOutraTitularidade = 41
        TEDMesmaTitularidade = 43
        LiquidacaoDeTitulosDoProprioBanco = 30
        PagamentoDeTitulosDeOutrosBancos = 31
        TributoDARFNormal = 16
        TributoGPSGuiaDaPrevidenciaSocial = 17
        TributoDARFSimples = 18
        PagamentoDeContasETributosComCodigoDeBarras = 11
    End Enum

    ''' <summary>
    ''' Same 1 to 3 as CNBA240IndicativoDeFormaDePagamento under other names.
    ''' </summary>
    Enum CNBA240NoIndicativoFormaDebito
        CreditoEmContaCorrent01DebitoEmContaCorrente = 1
        DebitoEmprestimoeFinanciamento = 2
        DebitoCartaoDeCredito = 3
    End Enum

    ''' <summary>
    ''' Only 0, 2, 5, 6 and 7 are defined. 1, 3 and 4 match no member.
    ''' </summary>
    Enum CNBA240NoModoAviso
        NaoEmiteAviso = 0
        EmiteAvisoSomenteParaORemetente = 2
        EmiteAvisoSomenteParaOFavorecido = 5
        EmiteAvisoParaORemetenteEFavorecido = 6
        EmiteAvisoParaOFavorecido2ViasParaORemetente = 7
    End Enum

    Enum CNBA240NoTipoServico
        Cobrança = 1
        BloquetoEletrônico = 3
        ConciliacaoBancaria = 4
        Debitos = 5
        CustodiaDeCheques = 6
        GestãoDeCaixa = 7
        ConsultaInformacaoMargem = 8
        AverbacaoDaConsignacaoRetencao = 9
        PagamentoDividendos = 10
        ManutencaoDaConsignacao = 11
        ConsignacaoDeParcelas = 12
        GlosaDaConsignacaoINSS = 13
        ConsultaDeTributosAPagar = 14
        PagamentoFornecedor = 20
        PagamentodeContasTributosEImpostos = 22
        Compror = 25
        ComprorRotativo = 26
        AlegacaoDoSacado = 29
        PagamentoSalarios = 30
        PagamentoDHonorarios = 32
        PagamentoDeBolsaAuxilio = 33
        PagamentoDePrebendaRemuneracaoAPadresESacerdotes = 34
        Vendor = 40
        VendorATermo = 41
        PagamentoSinistrosSegurados = 50
        PagamentoDespesasViajanteETransito = 60
        PagamentoAutorizado = 70
        PagamentoCredenciados = 75
        PagamentoDeRemuneracao = 77
        PagamentoRepresentantesVendedoresAutorizados = 80
        PagamentoBeneficios = 90
        PagamentosDiversos = 98
    End Enum

    ''' <summary>
    ''' Every record type fits in one digit. 6 to 8 are not used, and the file trailer is 9.
    ''' </summary>
    Enum CNBA240TipoDeRegistro
        HeaderDeArquivo = 0
        HeaderDeLote = 1
        RegistrosIniciaisDoLote = 2
        Detalhe = 3
        RegistrosFinaisDoLote = 4
        TrailerDeLote = 5
        TrailerDeArquivo = 9
    End Enum

    Enum EmprestimoOperacao
        EmpresaEmpresta = 1
        EmpresaTomaEmprestimo = 2
    End Enum

    ''' <summary>
    ''' Same values as NoOrigemDestinoRecurso.
    ''' </summary>
    Enum EmprestimoOrigemEDestino
        CaixaGeral = 1
        ContaBanco = 2
    End Enum

    Enum Modal
        Rodoviario = 1
        Aereo = 2
        Aquaviario = 3
        Ferroviario = 4
    End Enum

    ''' <summary>
    ''' 1 to 4 match Modal. Dutoviario 5 and Multimodal 6 exist only here.
    ''' </summary>
    Enum ModalCTe
        Rodoviario = 1
        Aereo = 2
        Aquaviario = 3
        Ferroviario = 4
        Dutoviario = 5
        Multimodal = 6
    End Enum

    ''' <summary>
    ''' Same 0, 1, 2 and 9 as NoModalidadeDoFrete and NoTipoFrete. An unset field reads as
    ''' PorContaDoEmitente, not SemFrete.
    ''' </summary>
    Enum ModalidadeDoFrete
        PorContaDoEmitente = 0
        PorContaDoDestinatArioRemetente = 1
        PorContaDeTerceiros = 2
        SemFrete = 9
    End Enum

    ''' <summary>
    ''' The 1 and 2 here are not the 0, 1, 2 and 9 codes of ModalidadeDoFrete.
    ''' </summary>
    Enum ModalidadeDoFreteCTRC
        cif = 1
        fob = 2
    End Enum

    ''' <summary>
    ''' Same values as ModoCalculoDinheiroNoCaixaVendasRecebimentos.
    ''' </summary>
    Enum ModoCalculoDinheiroNoCaixa
        RecebimentoEmDinheiroNosCupons = 1
        SangriasEmDinheiro = 2
    End Enum

    Enum ModoControleEstoqueProdutos
        NaoDefinido = 0
        VendaTemEstoqueControladoEmOutroCaixa = 1
        CaixaControlaEstoque = 2
    End Enum

    ''' <summary>
    ''' DivisaoTotalPorPreco is 0 and so is the default. It derives the quantity from the amount:
    ''' 100.00 at 5.00 gives 20, while 100.00 at 5.49 gives 18.2149… and needs rounding.
    ''' QuantidadeRecebidaAutomacao uses the quantity as reported instead.
    ''' </summary>
    Enum ModoEncontrarQuantidade
        DivisaoTotalPorPreco = 0
        QuantidadeRecebidaAutomacao = 1
    End Enum

    Enum ModoRelacionarCupomNfe
        NoCupomFiscal = 1
        NoCupomFiscalHodometroFrota = 2
    End Enum

    ''' <summary>
    ''' Values run from 0 to 19 without gaps. The next module would take 20.
    ''' </summary>
    Enum ModuloSistema
        Indefinido = 0
        ValorWindowns = 1
        ValorFrotaWindows = 2
        ValorSincronizadorLocal = 3
        ValorSincronizadorServidor = 4
        ValorPDVeGAB = 5
        ValorBackup = 6
        ValorControlador = 7
        ValorBackupEspelho1 = 8
        ValorBackupEspelho2 = 9
        ValorAgente = 10
        ValorDispMovel = 11
        ValorFidelidade = 12
        SatServico = 13
        SatDispositivoMovel = 14
        ValorFrotaAPI = 15
        ValorPosSitef = 16
        ValorGerencial5 = 17
        ValorPDV5 = 18
        ValorGAB5 = 19

        ' Other names the code gives to the modules above.
        Comercial = ValorWindowns
        ValorWindows = ValorWindowns
        ValorFronteiro = ValorFrotaWindows
        SincronizadorLocal = ValorSincronizadorLocal
        SincronizacaoLocal = ValorSincronizadorLocal
        SincronizadorServidor = ValorSincronizadorServidor
        SincronizacaoServidor = ValorSincronizadorServidor
        ValorDispositivosMoveis = ValorDispMovel
        ValorDispositivoMovel = ValorDispMovel
        Nenhum = Indefinido
        PosSitef = ValorPosSitef
        ' The sync program's two databases (AtualizacaoBP): its own, local one and the server's.
        Principal = ValorSincronizadorLocal
        Servidor = ValorSincronizadorServidor

        ' Modules of the suite whose programs are not in this repository.
        AC = 20
        AD = 21
        CP = 22
        EB = 23
        EP = 24
        NE = 25
        PY = 26
        NW = 27
        CT = 28
        CF = 29
        CZ = 30
        Financeiro = 31
        MedicaoOrcamento = 32
        Ponto = 33
        Contabil = 34
        BDSistemaMaster = 35
        PDV = 36
        ModuloPesagemRod = 37
        TEF = 38
        EventoSistema = 39
        OFX = 40
        Academico = 41
        CRM = 42
        WMS = 43
        SuporteTecnico = 44
        Estoque = 45
        NotaFiscal = 46
        VendasVarejo = 47
        POS = 48
        CTe = 49
        ValorClient = 50
        ValorWeb = 52
        ValorWebPadraoCidade = 53
        ValorWebDashboardCoordenador = 54
        ValorWebDashboardCliente = 55
        ValorWebRelatorioGerencialCoor = 56
        ValorExtratorXML = 57
        ValorWS = 58
        BulltZ = 59
        Buzios = 60
        Coraliz = 61
        EstoqueZ = 62
        Floraliz = 63
        Vitally = 64
        ValorBackOffice = 65
        Sincronizador = 66
        Faturacao = 67
        BackupPostgre = 68
        Atendimento = 69
        Varejo = 70
        Caixa = 71
        Pedidos = 72
        Rest = 73
        Fiscal = 74
        OrdemDeProducao = 75
        Manutencao = 76
        EstoqueIndustria = 77
        Clinica = 78
        Faturamento = 79
        Patrimonio = 80
        Viveiro = 81
        Agricultura = 82
        ContasReceberPagar = 83
        Inadimplencia = 84
        ContaFinanceira = 85
        NFe = 86
        LCDPR = 87
        Posto = 88
        LivrariaMarket = 89
        LivrariaMarketCierv = 90
        PontoDeVenda = 91
        ECommerce = 92
        BrutoReparacao = 93
        MercadoPago = 94
        Spaco = 95
        Marina = 96
        Servico = 97
        Valor_NotaFiscal = 98
        Valor_Financeiro_ContasAPagar = 99
        Valor_Financeiro_Reconciliacao = 100
        Valor_Gerencial = 101
        Valor_Patrimonial = 102
        Valor_Fiscal = 103
        Valor_GerenciadorDeCobranca_CobrancaAntiga = 104
        Valor_GerenciadorDeCobranca_Projetos = 105
        Valor_BandejaOFX = 106
        Valor_NotaFiscal_NFS = 107
        Valor_Contabilidade = 108
        Portal = 109
        Valor = 110
        Nutro = 111
        LiberacaoRetorno = 112
        QueroSinais = 113
        EMISSAONFE = 114
        EMISSAOCTE = 115
        eFinanc = 116
        EmissaoNFCe = 117
        Pagar = 118
        Super = 119
        Componente = 120
        WSValor = 121
        GAB = 122
        GestaoFinanceira = 123
        ContaCaixaIntegrada = 124
        ProntoAtendimento = 125
        Beerimport = 126
        Startpeople = 127
        Especial = 128
        SAC = 129
        Seguranca = 130
        ValorCTe = 131
        ValorNFe = 132
        PORTALCLIENTE = 133
        PORTALGTE = 134
        SINCRONIZA = 135
        ValorMDFe = 136
        Frota = 137
        IntegradoDFe = 138
        PDVOffline = 139
        Recepcao = 140
        Medico = 141
        Comum = 142
        ERPCli = 143
        ContabilCliente = 144
        Sinc = 145
        WEBAdm = 146
        WEBContador = 147
        BP = 148
        MDFe = 149
        WebBP = 150
        NFC = 151
        NFSe = 152
        EFD = 153
        MTR = 154
        DSI = 155
        Administrativo = 156
        Patrimonial = 157
        Magnetico = 158
        Bancos = 159
        RF = 160
        Web = 161
        INTERNET = 162
        FRENTE_LOJA = 163
        MOBILE_BALCAO = 164
        FAST_MOBILE = 165
        Windows = 166
        FAST_FRENTE_LOJA = 167
        FAST_FRENTE_LOJA_BROKER = 168
        APP_GESTAO_NEGOCIO = 169
        APP_GESTAO_EMPRESARIAL = 170
        BoletoBoleto = 171
        BoletoContaBancaria = 172
        BoletoTitulo = 173
        CTeCTe = 174
        CTeParametro = 175
        NotaFiscalDeProduto = 176
        NotaFiscalDeServico = 177
        ManifestoDocumentoDados = 178
        DadosMDFe = 179
        ECFParametro = 180
        OFXBanco = 181
        Compras = 182
        Cobranca = 183
        EDocs = 184
        Gerencial = 185
        ValorCtrc = 186
        ValorNfs = 187
        ValorGuia = 188
        soc = 189
        RemessaBancaria = 190
        ImportarExtrato = 191
        Certidao = 192
        ValorMDFeApp = 193
        ValorCTeApp = 194
        Desktop = 195
        AppCelular = 196
        ServicoDistribuidoWeb = 197
        ServicoDistribuidoDesktop = 198
        ServicoDistribuidoAppCelular = 199
        AplicativoEntrega = 200
        Widget = 201
        Totem = 202
        ServicoDistribuidoAplicativoEntrega = 203
        ServicoDistribuidoTotem = 204
        Corporativo = 205
        NFCe = 206
        Frente_de_Caixa = 207
        SAT = 208
        HotelEnterprise = 209
        PEAFEstoque = 210
        PEAFMesa = 211
        PEAFPizzaria = 212
        Fechamento_Diário = 213
        Lancamento_Diário = 214
        Nota_Fiscal_de_Serviço = 215
        Ordem_de_Serviço = 216
        Caixa__Ponto_de_Venda = 217
        Controle_de_Estoque = 218
        Ativo_Fixo = 219
        ImportadorOFX = 220
        ContasEmAberto = 221
        FOLHA_DE_PAGAMENTO = 222
        ValorDesktop = 223
        ValorFox = 224
        ValorLA = 225
        BriviLioMedico = 226
        Mobile = 227
        ServicoNotificacao = 228
        IntegradorHttt = 229
        ValorServer = 230
        IntegradorPlanilha = 231
        PCPPRO = 232
        PCPGER = 233
        FATGER = 234
        FATCOR = 235
        ECFGER = 236
        CTBHON = 237
        CTBHON2 = 238
        FATHON = 239
        FATHON1 = 240
        FATHON2 = 241
        FATHON3 = 242
        Fomento = 243
        SegVeiculo = 244
        Factoring = 245
        CRMCobrança = 246
        RH = 247
        NF = 248
        FluxoCaixa = 249
        Contabilidade = 250
        BVA = 251
        CONTAS = 252
        ADM = 253
        CALC_FRETE = 254
        Boleto = 255
        Endereco = 256
        EstrategiaPrecificacao = 257
        EstruturaMercadologica = 258
        EventoFinanceiro = 259
        EventoFinanceiroContaGerencial = 260
        FavorecidoContaCorrente = 261
        FavorecidoContaCorrenteConvenioCNAB = 262
        FolhaDePagamento = 263
        FolhaDePagamentoServidorConsignante = 264
        FolhaDePagamentoEventoFolha = 265
        FolhaDePagamentoEmprestimo = 266
        ControleDeTurno = 267
        FinanceiroLite = 268
        ReservaDeVaga = 269
        TabelaPreco = 270
        ValorE_Commerce = 271
        BackOffice = 272
        ControleDeAcesso = 273
        RecepcaoEntrada = 274
        RecepcaoSaida = 275
        CNAB = 276
        Extractor = 277
        ECF = 278
        SPED = 279
        Barramento = 280
        Maestro = 281
        Nucleo = 282
        VerticalCampos = 283
        VerticalObras = 284
        VerticalIndustria = 285
        MatrizEntregadores = 286
        FusionBooK = 287
        FusionCTe = 288
        FusionMDFe = 289
        FusionOFFice = 290
        FusionNFe = 291
        AtualizadorBase = 292
        FusionPAF = 293
        FusionADM = 294
        FusionSAT = 295
        FusionNFCe = 296
        FusionMED = 297
        CadastroEtiquetaMetroDin = 298
        CadastroEtiquetaSepia = 299
        Portaria = 300
        ProducaoBasicaWeb = 301
        ProducaoBasicaDesk = 302
        Almoxarifado = 303
        AgroNegocio = 304
        DCNegocio = 305
        DCOrcamento = 306
        OrdemProducao = 307
        GestaoEquipe = 308
        Pedido = 309
        GEDNegocio = 310
        GEDDcn = 311
        ModuloFinanceiro = 312
        ModuloPatrimonial = 313
        ModuloEstoque = 314
        ModuloContabil = 315
        ModuloSuporte = 316
        NotaFiscalEletronica = 317
        ComercializacaoECRPessoa = 318
        CobrancaBancaria = 319
        DadosExtrasXML = 320
        BriviLio = 321
        Formulario = 322
        Atualizacao = 323
        Auditoria = 324
        UtilitarioPDV = 325
        Apresentação = 326
        DAL = 327
        BO = 328
        Util = 329
        ValorTeste = 330
        PaginaParceiro = 331
        Robo = 332
        Arquiteto = 333
        Controlador = 334
        Licenciador = 335
        Sico = 336
        Fisco = 337
        BriviLioEstoque = 338
        BriviLioERP = 339
        BriviLioOrdemDeServico = 340
        ValorFinanceiro = 341
        BriviLioWeb = 342
        BriviLioBoleto = 343
        BriviLioModuloFiscal = 344
        BriviLioNuvem = 345
        ValorAgro = 346
        ValorContador = 347
        ValorCliente = 348
        ValorLoja = 349
        ValorAdmin = 350
        ValorDaemon = 351
        ValorDesenvolvimento = 352
        ValorVenda = 353
        ValorEstoque = 354
        ValorCaixa = 355
        ValorDepositoBancario = 356
        SysVend = 357
        SysRecibo = 358
        SysFinanc = 359
        SysEstoque = 360
        SysBanco = 361
        SysCtaDespesa = 362
        SysCheques = 363
        SysEmpresa = 364
        SysAcesso = 365
        SysUnidFederacao = 366
        Pessoa = 367
        PontoVenda = 368
        Suporte = 369
        Licencas = 370
        Retaguarda = 371
        Frente = 372
        Email = 373
        WebService = 374
        App = 375
        ACBr = 376
        Banco = 377
        COM = 378
        CTeNFe = 379
        EstoqueFornecedor = 380
        ValorAgil = 381
        Empresarial = 382
        BoletoBancario = 383
        SincronizadorValor = 384
        Tempo = 385
        PAF_ECF = 386
        SPF_NFE = 387
        SPF_NFC = 388
        SPF_LF = 389
        SPF_LFNFE = 390
        SPF_LFNFC = 391
        SPF_LFDANFE = 392
        Folha = 393
        Vigilante = 394
        Temperatura = 395
        Site = 396
        SicroWave = 397
        Sevidor = 398
        Atualizador = 399
        MobileDados = 400
        CargaMaq = 401
        ControleCabotagem = 402
        ControleFrete = 403
        ControleLoja = 404
        ControleVenda = 405
        PAE = 406
        EtiquetasCE = 407
        ControleBoleto = 408
        ControleCTe = 409
        ControleNFe = 410
        Transportes = 411
        APIJava = 412
        ClienteJava = 413
        ControleAcesso = 414
        Publico = 415
        ValorCFe = 416
        ValorNCA = 417
        ValorNF = 418
        ValorPDV = 419
        ValorReinf = 420
        ValorCNAB = 421
        ValorContab = 422
        ValorFINANC = 423
        AcessoBancoDadosSqlServer = 424
        AcessoBancoDadosFireBird = 425
        AcessoBancoDadosAccess = 426
        AcessoBancoDadosMySql = 427
        BancoDadosPostgreSQL = 428
        Loja = 429
        BACKOFISCE = 430
        LOJA_VIRTUAL = 431
        BLOG = 432
        FORUM = 433
        EMISSOR = 434
        PLANO_DE_VENDA = 435
        AGENDAMENTO = 436
        TAREFA = 437
        ValorGestor = 438
        ValorVarejo = 439
        ValorMobile = 440
        ValorECF = 441
        ValorECFMobile = 442
        ValorVarejoMobile = 443
        ValorLojaOnline = 444
        ValorDataSync = 445
        Combustivel = 446
        Mercantil = 447
        Supermercado = 448
        Farmacia = 449
        Oficina = 450
        Veterinario = 451
        Assistencia = 452
        Hoteleiro = 453
        Restaurante = 454
        TMS = 455
        Conciliacao = 456
        Axy = 457
        Configuracao = 458
        ControleCheque_CFC1_ = 459
        ConciliacaoBancaria_CNF1_ = 460
        Pedido_PED1_ = 461
        Faturamento_FAT1 = 462
        Consignacao_CSG1 = 463
        DFe = 464
        ValorNFeSincronizador = 465
        NotaFiscalServio = 466
        SmsDB = 467
        ValorNFeMonitor = 468
        LogPortal = 469
        EstoqueDB = 470
        ValorCTeMonitor = 471
        ValorCTeSincronizador = 472
        ValorGNREMonitor = 473
        FinanceiroDeCustoFixo = 474
        FinanceiroDeCustoVariavel01 = 475
        FinanceiroDeCustoVariavel02 = 476
        FinanceiroDeCustoVariavel03 = 477
        RHPonto = 478
        TransporteDeCarga = 479
        TransporteDePassageiro = 480
        RHFolhaDePagamento = 481
        FSIContabilidade = 482
        Chamada = 483
        BPM = 484
        ANTT = 485
        AppMotorista = 486
        Desenvolvimento = 487
        CTa = 488
        Mother = 489
        ServerSocket = 490
        Boletos = 491
        VImportador = 492
        NotificacaoNFSE = 493
        ValorFisco = 494
        Ouvidoria = 495
        BrokerOffShore = 496
        EngenhariaFinanceira = 497
        Tagview = 498
        DocumentoFiscal = 499
        InformeDeRendimento = 500
        Seguro = 501
        ChaveCTe = 502
        ChaveNFe = 503
        CIAP = 504
        APROVA = 505
        DROGAFACIL = 506
        DSG = 507
        FARMAFACIL = 508
        MSEG = 509
        RAC = 510
        VALOR_WEB_FILIAL_INTEGRA = 511
        CONSTRUJA = 512
        GESTOR_AG = 513
        Escritorio = 514
        Corretora = 515
        ValorXML = 516
        GestaoEquipamentos = 517
        APPValor = 518
        RECEPTIVO = 520
        AGENCIAMENTO = 521
        PROVISAO = 522
        COMPRAVENDA_VEICULO = 523
        Contabel = 524
        WebSite = 525
        Comissao = 526
        Conciliador = 527
        NotaFiscalEletrodica = 528
        TabelasBasicas = 529
        RecursoHumano = 530
        Repor = 531
        Projetar = 532
        Religar = 533
        Acessar = 534
        Pessoas = 535
        Reter = 536
        Integrar = 537
        Outro = 538
        Campo = 539
        Cnpj = 540
        Gfinanceiro = 541
        Integrador = 542
        Transporte = 543
        ORA_Cnpj = 544
        ORA_Frota = 545
        APV = 546
        sdwCaixa = 547
        FretePosto = 548
        FreteTransportadora = 549
        Embarcador = 550
        Loteria = 551
        Academia = 552
        Faculdade = 553
        Padaria = 554
        Vendas = 555
        Acesso = 556
        Importador = 557
        ControlePagamentos = 558
        BASE = 559
        ValorComercial = 560
        ValorFiscal = 561
        ValorIndustrial = 562
        FrenteCaixa = 563
        ValorPostoCombustivel = 564
        CooperativaSaude = 565
        Maxima_Agendamento = 566
        Dietas = 567
        Clientes = 568
        FiscalFatSaida = 569
        FiscalEntSaida = 570
        Vendedor = 571
        ContasReceber = 572
        Empresa = 573
        SuperValor = 574
        TurboValor = 575
        FunValor = 576
        CoreValor = 577
        CashValor = 578
        SetValor = 579
        BistrôValor = 580
        EmitteValor = 581
        ContaValor = 582
        ChefValor = 583
        Servir = 584
        Cadastro = 585
        ChavesAcesso = 586
        Biblia = 587
        Voucher = 588
        ValorFIN = 589
        ValorEDoc = 590
        ValorBook = 591
        ValorDFe = 592
        ValorEscritorioContabil = 593
        ValorBancoAtende = 594
        ValorBoleto = 595
        ValorLo = 596
        ValorTr = 597
        ValorREST = 598
        ValorSBO = 599
        Valor5 = 600
        Frotas = 601
        PerfilAcesso = 602
        Hotel = 603
        ProgramaFidelidade = 604
        Abastecimento = 605
        Troca = 606
        Relatorio = 607
        BaseGenerica = 608
        Arrendamento = 609
        Transportador = 610
        Contábil = 611
        Chat = 612
        Sincronização = 613
        ControladorDeProcessos = 614
        APF = 615
        Monitor = 616
        ERP = 617
        ContasPagar = 618
        EmissorCTe = 619
        EmissorNF3eTeleCom = 620
        ForcaVenda = 621
        Sede = 622
        ControleDeColeta = 623
        LerVendas = 624
        CadastroUnificacao = 625
        ControleProdutos = 626
        ControleAbastecimento = 627
        ControleEncerrantes = 628
        ControleTanque = 629
        CadastroDePostos = 630
        ValorGerencialMedico = 631
        ValorGerencialMedicoDesktop = 632
        ValorContaOnline = 633
        ValorBackOfficeOnLine = 634
        ValorCadastrosOnLine = 635
        ValorTarefasAdministrativas = 636
        ValorBusinessIntelligence = 637
        IcmsPis = 638
        FiscoDF = 639
        ClawTeste = 640
        ClawProducao = 641
        XMLExportarImportar = 642
        ValorMensagens = 643
        Evento = 644
        Cadastro_Editora = 645
        Cadastro_Empresa = 646
        Cadastro_de_Produtos = 647
        Tabelas = 648
        Seguranca_Sistema = 649
        Registro = 650
        Armazenagem = 651
        Exportador = 652
        Locacao = 653
        WindowsCliente = 654
        WebCliente = 655
        WindowsServico = 656
        WindowsEmissaoFatura = 657
        WindowsLimitesCliente = 658
        Sincronizado = 659
        ServicoSincronizacao = 660
        ControladorCliente = 661
        ControladorServidor = 662
        ValorFacil = 663
        ValorImportador = 664
        Validacao = 665
        Operador = 666
        Agricola = 667
        ValorGestao = 668
        ValorGestaoWeb = 669
        ValorCte_Nfe = 670
        ValorGestaoIntegrador = 671
        NFeImportada = 672
        NFSeImportada = 673
        BancoDados = 674
        CadastroGeral = 675
        SisValor = 676
        SVAdministrador = 677
        SV_Estoque = 678
        SVAuxiliar = 679
        SisValorFiscal = 680
        SisValorContabil = 681
        SVFin = 682
        SVPDV = 683
        MonitorValor = 684
        Dicionario = 685
        Visas = 686
        Auxiliar = 687
        ACBR_ERP = 688
        Emite_NFSE_ImplantaA = 689
        Emite_NFSE_LibreDigital = 690
        Emite_NFSE_Governa = 691
        Emite_NFSE_ThemaSoft = 692
        Emite_NFSE_ActonProjetos = 693
        T1 = 694
        T2 = 695
        T3 = 696
        T4 = 697
        T5 = 698
        T11 = 699
        T12 = 700
        T16 = 701
        T17 = 702
        T18 = 703
        T19 = 704
        VALOR_SISTEMAS_APP = 705
        VALOR_SISTEMAS_GESTAO_CONTABIL = 706
        VALOR_SISTEMAS_WEB = 707
        VALOR_SISTEMAS_WEB_SERVICE = 708
        VALOR_SISTEMAS_CLICK = 709
        VALOR_SISTEMAS_APP_CTe = 710
        VALOR_SISTEMAS_APP_NFe = 711
        VALOR_SISTEMAS_WEB_CTe = 712
        VALOR_SISTEMAS_WEB_MDFe = 713
        VALOR_SISTEMAS_WEB_NFe = 714
        ClienteVendas = 715
        CCBrasil = 716
        CCLegal = 717
        Automacao = 718
        Fidelidade = 719
        Provento = 720
        AtualizacaoPAF = 721
        Sebrae = 722
        ARP = 723
        Contratos = 724
        SAE = 725
        VAN = 726
        Assistente = 727
        SiEmpresa = 728
        ContasAReceber = 729
        ContasAPagar = 730
        Tesouraria = 731
        Fatura = 732
        OrcamentoTransporte = 733
        JURIDICO = 734
        MobileTrust = 735
        Recebimento = 736
        Cardapio = 737
        SWBase = 738
        LCPR = 739
        PONTO_VENDA = 740
        VALOR_MOBILE = 741
        VALOR_CFE = 742
        VALOR_CTE = 743
        VALOR_MDFE = 744
        ValorFinancas = 745
        ValorFrota = 746
        ValorRH = 747
        ValorPOS = 748
        ValorAgendaCliente = 749
        Bancario = 750
        ControleDePonto = 751
        ParceiroDeNegocio = 752
        Instalador = 753
        AgendamentoWebService = 754
        ETA = 755
        CDF = 756
        BDEPS = 757
        WS_DISTRIBUIDOR = 758
        WS_FORNECEDOR = 759
        WS_CLIENTE_EMP = 760
        BRP = 761
        ECD = 762
        Balanca = 763
        GestaoCheffe = 764
        Laboratorio = 765
        Suprimentos = 766
        IntegracaoFiscal = 767
        DCL = 768
        Anvisa = 769
        [Interface] = 770
        GestaoHibrida = 771
        SPOT = 772
        TrocoSeco = 773
        SuporteCTe = 774
        SuporteBalanca = 775
        eds = 776
        recebedor = 777
        mve = 778
        AdmValor = 779
        Geval = 780
        GevalGestor = 781
        GevalDemo = 782
        GevalSupervisor = 783
        VendaDiretaGestor = 784
        VendaDiretaCorreiro = 785
        GestorNFCe = 786
        GestorNFe = 787
        GestorMDFe = 788
        GestorNFSe = 789
        Administrador = 790
        ValorVeiculos = 791
        ValorWebAdm = 792
        P2K = 793
        ValorAssets = 794
        ValorMA = 795
        ValorMES = 796
        ValorBPMCloud = 797
        CartaDeCorrecao = 798
        ControleDeEstoque = 799
        EstoqueQuantidade = 800
        ImportadorDeDados = 801
        InutilizacaoDeNumeracao = 802
        PlanoDeContas = 803
        ValorDistribuidora = 804
        ValorWindowsService = 805
        ValorDoctoElet = 806
        AdmBriviLio = 807
        IntegradorContabil = 808
        Simulador = 809
        cloudsefaz = 810
        SincronizadorWin = 811
        API = 812
        SincronizadorAndroid = 813
        Checklist = 814
        RedeAbastecimentoValor = 815
        MobileLoja = 816
        RateioDespesa = 817
        Plano = 818
        AdministradoraCartao = 819
        MovimentoCaixa = 820
        Lancamento = 821
        Favorecido = 822
        DepositoTerceiro = 823
        ComissaoPagamento = 824
        ComissaoRecebimento = 825
        TerminalTEF = 826
        Automovel = 827
        ControleDoacaoSangue = 828
        FaturamentoVenda = 829
        MalaDireta = 830
        Planejamento = 831
        ControleEquipamento = 832
        Score = 833
        ContabilEFiscal = 834
        SincronizadorWS = 835
        SincronizadorOFX = 836
        WSTributos = 837
        PAF = 838
        Desenv = 839
        Homologacao = 840
        SPCIntegrado = 841
        SPCDriveway = 842
        SPCCallCenter = 843
        ValorDrive = 844
        ValorNotaFiscalEletronica = 845
        ValorSecretaria = 846
        ValorAuto = 847
        Importacao = 848
        Consultas = 849
        OrdemServico = 850
        classificador = 851
        PetCare = 852
        Estetica = 853
        Sgq = 854
        Funcionario = 855
        Escola = 856
        Ead = 857
        ValorSP = 858
        ConstrucaoB = 859
        GestorAdministrativo = 860
        Geral = 861
        GestorAdministrativoWeb = 862
        SGEPetros = 863
        SGLProdutos = 864
        SGCPessoas = 865
        SAFinanceiro = 866
        SAContas = 867
        SGWPos = 868
        ACBankInterno = 869
        SGFAtivos = 870
        SGPProdutos = 871
        SALogistica = 872
        SAEnergia = 873
        Aplicacao = 874
        Orcamento = 875
        CaixaDiario = 876
        CadastroCompleto = 877
        ValorWebCaixaDiario = 878
        QuiosqueExpress = 879
        ValorWebFilho = 880
        Simanut = 881
        Grafica = 882
        Contas_A_Pagar = 883
        Contas_A_Receber = 884
        Ordem_de_Servico = 885
        Movimento = 886
        Fisico = 887
        Cadastros = 888
        Completo = 889
        ValorMercurio = 890
        ValorCoral = 891
        ValorOpala = 892
        ValorRubi = 893
        ValorMilano = 894
        ValorTopazio = 895
        ValorEsmeralda = 896
        ValorDiamante = 897
        ValorGrafeno = 898
        ValorHoupal = 899
        ValorJade = 900
        AdministradoraCobranca = 901
        TELEATENDIMENTO = 902
        GuiaRecolhimento = 903
        Gestor = 904
        Foco = 905
        AreaDeTI = 906
        MovInterno = 907
        PalmFrota = 908
        PalmFoco = 909
        ContratoRepresentante = 910
        ContratoTransportador = 911
        ContratoReboque = 912
        VALOR_ECF = 913
        VALOR_NFE = 914
        VALOR_BOLETO = 915
        VALOR_POSTO = 916
        VALOR_POSTO_CONTROLE = 917
        VALOR_NFSE = 918
        VALOR_ATIVO_FIXO = 919
        VALOR_NFCE = 920
        VALOR_ECF_2017 = 921
        Cooperativa = 922
        Seguradora = 923
        Certificado = 924
        ControleRepositorio = 925
        EstoqueNota = 926
        Industria = 927
        Servicos = 928
        Derivados = 929
        GestaoCultivoSafraPecuariaSilvicultura = 930
        ErpJr = 931
        PetFood = 932
        Link = 933
        GestaoPatrimonio = 934
        GestaoComercial = 935
        GestaoRural = 936
        ControleFrota = 937
        APIServer = 938
        DFE_Server = 939
        ProjetosImplantacao = 940
        Administracao = 941
        ManutencaoWEB = 942
        CaixaFrontLoja = 943
        FaturamentoIntegracaoSSIS = 944
        FiscalPR = 945
        FaturamentoRusso = 946
        Checkout = 947
        Integracao = 948
        ValorServicos = 949
        GestorPedidos = 950
        Simples = 951
        UnidadeVenda = 952
        Modulador = 953
        Visual = 954
        Funcional = 955
        Global_ = 956
        ControleEstoque = 957
        ControleFinanceiro = 958
        ControleRepresentacao = 959
        ConhecimentoTransporteEletronico = 960
        Configurador = 961
        ManifestoEletronico = 962
        Suprimento = 963
        GestaoFinanceiro = 964
        Aluguel = 965
        Turismo = 966
        ControleLavanderia = 967
        ControleEstacionamento = 968
        ControleLoteria = 969
        Pedagio = 970
        Desconhecido = 971
        ValorEMS = 972
        ValorBusinessPro = 973
        ValorGold = 974
        ValorBancoHoras = 975
        ValorRestaurantesPro = 976
        ValorPremium = 977
        ValorBike = 978
        ValorPremiumWeb = 979
        ValorPremiumCloud = 980
        APIValor = 981
        valorClientWCF = 982
        ValorTransportes = 983
        valorBIZViewer = 984
        valorMovel = 985
        Menu = 986
        ValorRestaurante = 987
        aprovacoes = 988
        Compartilhado = 989
        Curso = 990
        EDI = 991
        Shopping = 992
        Padrao = 993
        ContasVariaveis = 994
        ExtratoBancario = 995
        AdmCondominio = 996
        Ativos = 997
        BPE = 998
        DFeBusca = 999
        DFeDownloadXml = 1000
        DFeConexao = 1001
        SAF = 1002
        SCI = 1003
        AGR = 1004
        FIS = 1005
        CPG = 1006
        CI = 1007
        BFI = 1008
        BDI = 1009
        BHI = 1010
        BVI = 1011
        BGI = 1012
        BAGF = 1013
        BNI = 1014
        VBI = 1015
        BMDF = 1016
        ValorPrime = 1017
        ValorUnificado = 1018
        ValorCorporativo = 1019
        NfseNFe = 1020
        ORDEMSERVICOS = 1021
        LojaVirtual = 1022
        OUTROS = 1023
        RELATORIOS = 1024
        Veiculo = 1025
        Eventos = 1026
        FCA = 1027
        CLI = 1028
        CMR = 1029
        PNF = 1030
        DRE = 1031
        CDI = 1032
        PLA = 1033
        ESus = 1034
        eSusAD = 1035
        SIA = 1036
        Atenua = 1037
        Deploy = 1038
        DeployWeb = 1039
        Easi = 1040
        BemTeVi = 1041
        EXTRATO = 1042
        IMOB = 1043
        SISTEMAS = 1044
        GESTAOCONTABIL = 1045
        ASSOCIADO = 1046
        CAIXA_ASSOCIADO = 1047
        IMOBASSOCIADO = 1048
        EXTRATO_ASSOCIADO = 1049
        Controladoria = 1050
        Venda = 1051
        Projeto = 1052
        TecnicoPDV = 1053
        CreditoDeCarbono = 1054
        Comercializacao = 1055
        IntegracaoBancaria = 1056
        RondoniaCompras = 1057
        ValorAgenda = 1058
        ValorEncomenda = 1059
        ValorNFCe = 1060
        DataWarehouser = 1061
        TI = 1062
        Sistema = 1063
        ModuloWeb = 1064
        FCCadernoDeAtividadesVegetais = 1065
        FCCadernoDeCampo = 1066
        FCCadernoDigital = 1067
        GestaoEscolar = 1068
        ContaCorrente = 1069
        ControleDeEquipamentos = 1070
        ClassificadorDeProdutos = 1071
        CARGAS = 1072
        BaixaWebService = 1073
        Embranco = 1074
        OutrasDespesas = 1075
        BASE_GERAL = 1076
        MOBILECAIXA = 1077
        Base_PAF = 1078
        Base_DFE = 1079
        NOTITIASONLINE = 1080
        POS_VENDA = 1081
        POS_VENDA_ADM = 1082
        ImportacaoNfe = 1083
        Rural = 1084
        ImportacaoXML = 1085
        ImportacaoOFX = 1086
        ContasPagarReceber = 1087
        Geco = 1088
        ConhecimentoTransporte = 1089
        FinancasGlobal = 1090
        DocumetoFiscalEletronico = 1091
        Trator = 1092
        Nutricao = 1093
        JCI = 1094
        LeiteEgovernanca = 1095
        Bovinos = 1096
        FazendaLeiteira = 1097
        TransferenciaEmbrioes = 1098
        TecnicoGestor = 1099
        PostoLiquido = 1100
        AbastecimentoMA = 1101
        DeskTopWindows = 1102
        WindowsServices = 1103
        UnidadeDeTerminalConsulta = 1104
        AplicativoMobile = 1105
        AplicativoAutoAtendimento = 1106
        AplicativoGarcom = 1107
        AplicativoMobileFrota = 1108
        AplicativoRelogioPresenca = 1109
        AplicativoMobileEstoque = 1110
        AplicativoMobileOrdemProducao = 1111
        OrdemDeServico = 1112
        PreVenda = 1113
        Analista = 1114
        EmissorNFe = 1115
        Maquinas = 1116
        EmissorNFSe = 1117
        EmissorMDFe = 1118
        Admin = 1119
        Balcao = 1120
        Callcenter = 1121
        Enterprise = 1122
        Servidor_Consulta_Credito = 1123
        Servidor_Admin_Vale = 1124
        Servidor_Callcenter_Vale = 1125
        Servidor_Balcao_Vale = 1126
        Servidor_Restaurante_Vale = 1127
        FIN = 1128
        EST = 1129
        Pat = 1130
        COT = 1131
        Uberizza = 1132
        Contrato = 1133
        BPBancoDeDados = 1134
        BPValorEscritorio = 1135
        SBValorCadastro = 1136
        SBValorFinanceiro = 1137
        SBValorTributos = 1138
        SBGeradorCTe = 1139
        SBValorEstoque = 1140
        SBValorProducao = 1141
        SBValorPontoDeVenda = 1142
        SBValorPosto = 1143
        Agroneg = 1144
        CAD = 1145
        FAT = 1146
        OFI = 1147
        BOL = 1148
        EDOC = 1149
        Web_Empresa = 1150
        RE = 1151
        CR = 1152
        MovimentacaoBancaria = 1153
        FiscalServico = 1154
        CaixaBanco = 1155
        ControleDeVeiculos = 1156
        Gestao = 1157
        FrotaEmpresa = 1158
        WebValor = 1159
        Escrita = 1160
        PreDocumento = 1161
        FrotaPessoal = 1162
        Autonomo = 1163
        Maintenance = 1164
        PortalOnline = 1165
        PortalBytewise = 1166
        BotCobranca = 1167
        SuporteJuridico = 1168
        ValorBase = 1169
        ValorCentralizador = 1170
        ValorEnxuto = 1171
        ValorFuturo = 1172
        ValorLivre = 1173
        ValorSocial = 1174
        ValorFBfaturamento = 1175
        ValorFBNfce = 1176
        PCP = 1177
        Producao = 1178
        DrogaSil = 1179
        Proteshop = 1180
        FrenteDeCaixaServidor = 1181
        Compromisso = 1182
        Compra = 1183
        Software = 1184
        Parceiro = 1185
        AdministradoraFidelidade = 1186
        VALOR_DESKTOP = 1187
        VALOR_GNRE = 1188
        VALOR_BASE = 1189
        VALOR_BASE_FIREBIRD = 1190
        VALOR_SYNC = 1191
        VALOR_DESKTOP_FIREBIRD = 1192
        GestaoDePessoas = 1193
        CIOT = 1194
        Financas = 1195
        Sindico = 1196
        FolhaPagamento = 1197
        Comercio = 1198
        DocumentacaoFiscal = 1199
        Manufatura = 1200
        Financiamento = 1201
        PRO = 1202
        MOB = 1203
        CNC = 1204
        PDA = 1205
        ROF = 1206
        SDV = 1207
        eTax = 1208
        OnMed = 1209
        SysPharma = 1210
        HelpDesk = 1211
        Roteirizador = 1212
        eSocial = 1213
        Holerite = 1214
        ExtensnlWhatsApp = 1215
        Habilitacao = 1216
        Especifico = 1217
        FiscalContabil = 1218
        Pessoal = 1219
        Valor_Web = 1220
        Valor_Pos = 1221
        Valor_View = 1222
        Valor_Coletor = 1223
        Valor_Service = 1224
        Fiscal_NFe = 1225
        Fiscal_CTe = 1226
        Valor_Interop = 1227
        ContaSAL = 1228
        FIN_CRED = 1229
        FIN_CRED_Service = 1230
        PCPV = 1231
        DisCOM = 1232
        RET = 1233
        NFeNFCe = 1234
        MASTER = 1235
        AgenteCorretor = 1236
        Marketing = 1237
        Notas = 1238
        Risco = 1239
        MSSQL = 1240
        SQLServer = 1241
        PostgreSQL = 1242
        FirebirdSQL = 1243
        MYSQL = 1244
        GestaoEmpresarial = 1245
        Logistica = 1246
        Produtivo = 1247
        ControleLogistico = 1248
        Maliote = 1249
        Agronomico = 1250
        ProdutorRural = 1251
        FaturamentoMesa = 1252
        FaturamentoMesaPortado = 1253
        Fire = 1254
        Valor1000 = 1255
        ValorAPIs = 1256
        Digita = 1257
        ControleTotal = 1258
        MFE = 1259
        ENotas = 1260
        eSoc = 1261
        RecursosHumano = 1262
        GestãoComercial = 1263
        PatrimônioPessoal = 1264
        SSP = 1265
        Indicadores = 1266
        EmissorNotaFiscal = 1267
        EstoqueInventario = 1268
        TBOnLineFinanceiro = 1269
        ControleTransportadoraLite = 1270
        ControleTransportadora = 1271
        Ralretor_PortoMontenegro = 1272
        Bradeto_Comercial_Tocantins = 1273
        Agro_Petroquimica = 1274
        RALSAVIO_Construções_Eirele = 1275
        Zaltaza = 1276
        Terraplenagem = 1277
        Aprimore = 1278
        CalroRo = 1279
        MIRALOR = 1280
        SELTEVEX = 1281
        Caixa_ECF = 1282
        NFE_CLIENTE = 1283
        Serro = 1284
        SincronismoCaixa_ECF = 1285
        SincronismoVendas = 1286
        NFeTransmissor = 1287
        NFeGerenciador = 1288
        CTeTransmissor = 1289
        CTeGerenciador = 1290
        SEFAZTransmissor = 1291
        TransmissorContabil = 1292
        MDFeTransmissor = 1293
        NFSeTransmissor = 1294
        SEFAZCTeTransmissor = 1295
        WebFiscal = 1296
        ClienteEmail = 1297
        cartaovisita = 1298
        coletordados = 1299
        previdenciaTerceiro = 1300
        ATF = 1301
        Atencao = 1302
        CaixaPostal = 1303
        Droid = 1304
        ValorConfere = 1305
        EntradaNotaFiscal_Saude = 1306
        DCTe = 1307
        UtilitarioConsultaSat = 1308
        VendaDelivery = 1309
        TabelaFixa = 1310
        Ativo = 1311
        Vestibular = 1312
        RecursosHumanos = 1313
        IntegracaoValor = 1314
        OperadoraCartao = 1315
        BEAUTY = 1316
        AUTO_ATENDIMENTO = 1317
        REVENDA = 1318
        LAVA_RAPIDO = 1319
        FILIAL = 1320
        BACKUP = 1321
        CONTABILSEAD = 1322
        CONTROLE = 1323
        EXPORT = 1324
        IMPORT = 1325
        CONTROLEADM = 1326
        IMPORTOFX = 1327
        EXPOXML = 1328
        CADNFE = 1329
        CADNFSE = 1330
        PONTOETE = 1331
        BackupOnline = 1332
        ValorKids = 1333
        PontoEletronico = 1334
        VestNfe = 1335
        VestNfse_tm = 1336
        VestNFCe = 1337
        VestMDFe = 1338
        NoDefinido = 1339
        GestorBPe = 1340
        GestorRessarcimento = 1341
        CTeEP = 1342
        ChatTech = 1343
        SMP = 1344
        [Default] = 1345
        ControleRabbit = 1346
        ControleGas = 1347
        Saude = 1348
        AreaAdministrador = 1349
        AreaCliente = 1350
        Admin_Valor_Nuvem = 1351
        SistemaExterno = 1352
        MobileServidor = 1353
        MobileApp = 1354
        RegraS = 1355
        Agenda = 1356
        GestaoNeg = 1357
        FiscalCTeOS = 1358
        QTGestao = 1359
        FiscalMDFe = 1360
        Nuvem = 1361
        PortalTiss = 1362
        ControleLicenca = 1363
        ValorConfig = 1364
        GerenciadorDePDV = 1365
        Sistema_USA = 1366
        Sistema_Ponto_de_Venda_USA = 1367
        Sistema_de_Estoque_USA = 1368
        Sistema_de_Emissão_de_NFCe_USA = 1369
        Financeiro_USA = 1370
        Ativo_Fixo_USA = 1371
        Isis_Integrator = 1372
        Sistema_Administrativo_USA = 1373
        Sistema_Administrativo_Restrito_USA = 1374
        OnLine = 1375
        ValorCorp = 1376
        DashBoard = 1377
        Cidades = 1378
        ValorFactor = 1379
        Catalogo = 1380
        ClassificadorNFe = 1381
        GestaoCTe = 1382
        GestaoMDFe = 1383
        TabelaCompartilada = 1384
        Ferragens = 1385
        Conferencia = 1386
        Produtos = 1387
        FID = 1388
        GND = 1389
        IND = 1390
        INT = 1391
        RST = 1392
        VAL = 1393
        PLT = 1394
        EQP = 1395
        CPI = 1396
        WebServices = 1397
        RelatorioConfiguravel = 1398
        EmissorNota_Servico = 1399
        EFD_ICMS_IPI = 1400
        EFD_Contribuicoes = 1401
        AgenciaDigital = 1402
        Criacao = 1403
        DataCenter = 1404
        VCB = 1405
        NFPaulista = 1406
        ProcessoELeilao = 1407
        SGLProcesso = 1408
        SquadCobranca = 1409
        SCE_Configuracao = 1410
        SGLConfiguracao = 1411
        DataBrokerWEB = 1412
        InclusoesDirecionadas = 1413
        Arrecada = 1414
        Integração = 1415
        sobreras = 1416
        BuscarPreco = 1417
        Atmatrix = 1418
        Relatórios = 1419
        Pet = 1420
        ETL = 1421
        RAP = 1422
        BIG = 1423
        CFe = 1424
        CFeSAT = 1425
        BackupValor = 1426
        NFSeBauru = 1427
        CFeSATBauru = 1428
        UnitTest = 1429
        Executor = 1430
        AppValorHunter = 1431
        ServicoValorEstoque = 1432
        AppIntegracao = 1433
        Entidades = 1434
        RuralSincronizacao = 1435
        BancoDeDados = 1436
        BaixadeTitulo = 1437
        FluxEmp = 1438
        Remoto = 1439
        ValorED = 1440
        ValorFol = 1441
        ValorCorretora = 1442
        CRMOBILE = 1443
        INFRA = 1444
        MOB_SEGURANCA = 1445
        OFFICE = 1446
        AUTOSSERVICO_ANDROID = 1447
        PDV_Varejo = 1448
        ECONTADOR = 1449
        SMARTDEVICE = 1450
        BRIVILIO_GO = 1451
        ValorAccess = 1452
        ValorAppCaixa = 1453
        ValorCIAP = 1454
        ValorDBNavigator = 1455
        ValorNut = 1456
        ValorSintegra = 1457
        Contas_Filiais = 1458
        Controle_Entregas = 1459
        Obra = 1460
        Manifesto_CTE_MDFE = 1461
        ValorAutenticador = 1462
        ValorTMS = 1463
        ValorWebDFe = 1464
        ValorCadastro = 1465
        ValorWebServices = 1466
        Padrão = 1467
        Telemarketing = 1468
        SFC = 1469
        BalanceteOnline = 1470
        GestaoComercialFrota = 1471
        FinanceiroFrota = 1472
        EstoqueFrota = 1473
        Transportadora = 1474
        GestaoComercialTransportadora = 1475
        EstoqueTransportadora = 1476
        FinanceiroTransportadora = 1477
        Agropecuaria = 1478
        GestaoComercialAgropecuaria = 1479
        EstoqueAgropecuaria = 1480
        AgtValor = 1481
        AutoCom = 1482
        ValorAtendimento = 1483
        FinancasBase = 1484
        FinancasCD = 1485
        ValorLE = 1486
        ValorMob = 1487
        ValorMobCD = 1488
        FRENTE_CAIXA = 1489
        FOLHA_PAGAMENTO = 1490
        ASSINATURA_DIGITAL = 1491
        ADMINISTRADOR_SISTEMA = 1492
        SEGMENTO_PET = 1493
        ATACADO = 1494
        Pagamento = 1495
        ImportadorGenerico = 1496
        ServicoTecnico = 1497
        ServicoFiscal = 1498
        Franquia = 1499
        PULsar = 1500
        ServidorTEF = 1501
        PagFor = 1502
        ControladorServico = 1503
        NServEletronica = 1504
        Colaboracao = 1505
        ContasAReceberPagar = 1506
        CorpGere = 1507
        FaturamentoRefrigerada = 1508
        Fretes = 1509
        Veiculos = 1510
        ArquivoCNAB = 1511
        ArquivoOFX = 1512
        EnvioEmail = 1513
        GerenciadorNotasNFSE = 1514
        ModuloBancos = 1515
        ArquivosGeral = 1516
        Produto = 1517
        GestaoTotal = 1518
        CotaViaMonitor = 1519
        ModuloPortal = 1520
        ModuloInstalador = 1521
        FAS = 1522
        LIS = 1523
        ModuloAPI = 1524
        Recepcoes = 1525
        Valor_CarracaRecupera = 1526
        CarracaRecupera = 1527
        ValorSAC = 1528
        SOL = 1529
        Marketplace = 1530
        ValorMobileLink = 1531
        Cert = 1532
        nDev = 1533
        nfe_ob = 1534
        nfe_sp = 1535
        nfp_sc = 1536
        nMan = 1537
        nota = 1538
        Asaas = 1539
        pai = 1540
        nota_ctb = 1541
        Plataforma = 1542
        Diario = 1543
        Tomador = 1544
        Frisio = 1545
        AutorizaFact = 1546
        AutorizaMei = 1547
        AutorizaPlus = 1548
        AutorizaPro = 1549
        AutorizaStd = 1550
        TotalGerencial = 1551
        TotalLoja = 1552
        TotalRestaurante = 1553
        ValorAutoDeveloper = 1554
        CentralAtendimento = 1555
        ValorExpress = 1556
        ValorServerTrial = 1557
        ValorServices = 1558
        ValorOnlineCTe = 1559
        ValorOnlineNFe = 1560
        ValorOnlineMDFe = 1561
        ServidorDeBancoDeDadosValor = 1562
        VisualizadorDeDamdfe = 1563
        Fornecedores = 1564
        Cms = 1565
        Receita = 1566
        ImpostoRenda = 1567
        ControleFrotas = 1568
        FiscalNFe = 1569
        FiscalNFCe = 1570
        ObrigacoesFiscaisEletronicas = 1571
        ModuloTrackerECommerce = 1572
        ModuloTrackerRevenda = 1573
        ModuloTrackerOperador = 1574
        ModuloTrackerEmpresas = 1575
        ModuloCliente = 1576
        ControlNowWindows = 1577
        ControlNowWeb = 1578
        ControlNowWebPrincipal = 1579
        TrackerWebEmpresas = 1580
        TrackerWebOperador = 1581
        FECHA_CAIXA = 1582
        CALL_CENTER = 1583
        Cliente = 1584
        FINANCEIRO_RESPONSAVEL = 1585
        RESERVA_HOTEL = 1586
        TELE_ENTREGA = 1587
        ROTA = 1588
        ServicosGerais = 1589
        ConexaoCaixa = 1590
        AplicacaoWeb = 1591
        Web_Ponto_De_Venda = 1592
        Web_Account = 1593
        AplicativoAccount = 1594
        AplicativoUpdateManager = 1595
        ValeFrete = 1596
        AtendimentoGravacao = 1597
        AtendimentoConsulta = 1598
        ControleArquivo = 1599
        Gerenciador_de_Arquivos = 1600
        SacDesktop = 1601
        Roteirizacao = 1602
        cAdministrativo = 1603
        cComercial = 1604
        cEstoque = 1605
        cContabil = 1606
        cFinanceiro = 1607
        cPontoDeVenda = 1608
        cOnLine = 1609
        cOffLine = 1610
        cBoletoBancario = 1611
        Acad = 1612
        FT = 1613
        EmissorFiscal = 1614
        EmpresaCloud = 1615
        AcessoCloud = 1616
        LOJ = 1617
        NFP = 1618
        Recebiveis = 1619
        Consignacao = 1620
        Pagamentos = 1621
        Investimentos = 1622
        DFePapel = 1623
        NFEPublicacao = 1624
        NFCPublicacao = 1625
        CTePublicacao = 1626
        ECFPublicacao = 1627
        CF_e = 1628
        CF_ePublicacao = 1629
        Tablet = 1630
        ValorCompra = 1631
        ValorContabil = 1632
        ValorSegurança = 1633
        ValorConsulta = 1634
        DataConsulta = 1635
        AnaliseDelinquencia = 1636
        FrenteLoja = 1637
        RegraNegocio = 1638
        FinMais = 1639
        FinancasPessoal = 1640
        Valor_NFe_5_0 = 1641
        Valor_CTe_5_0 = 1642
        ValorCampo = 1643
        ValorCampoMobile = 1644
        ValorCampoMobileTemp = 1645
        ValorCampoDoador = 1646
        Central = 1647
        Expedicao = 1648
        BancoHoras = 1649
        KSS = 1650
        Vendig = 1651
        GaMax_Academico = 1652
        GaMax_Hoteleiro = 1653
        GaMax_Vendig = 1654
        DropOff = 1655
        SISGET = 1656
        CONTAS_RECEBER = 1657
        CONTAS_PAGAR = 1658
        CVP = 1659
        CAW = 1660
        ExpedicaoERP = 1661
        GestaoNotaFiscalERP = 1662
        GestaoNotaFiscalCAR = 1663
        GestaoNotaFiscalDFE = 1664
        ControleCobranca = 1665
        Server = 1666
        CargaStringConexao = 1667
        Comm = 1668
        BackupAuto = 1669
        ImportacaoDFe = 1670
        ImportadorXML = 1671
        DFeSVC = 1672
        ModuloBC = 1673
        ModuloBS = 1674
        ModuloPR = 1675
        ModuloNE = 1676
        ModuloBM = 1677
        ModuloVarejo = 1678
        ModuloAtacado = 1679
        ModuloGPET = 1680
        ModuloGCC = 1681
        ModuloBSCert = 1682
        ModuloCTeManager = 1683
        Expedição = 1684
        Romaneio = 1685
        ValorRamsoft = 1686
        ValorTrf = 1687
        ValorQuantico = 1688
        Magis = 1689
        Zeus = 1690
        Garbo = 1691
        Ifestus = 1692
        ByteYon = 1693
        DocumetosFiscais = 1694
        ControleVeiculos = 1695
        Agata = 1696
        Solon = 1697
        BD_CadastroBasico = 1698
        BD_RelatoriosCtb = 1699
        BD_IntegradoCtb = 1700
        BD_Contabilidade = 1701
        BD_Tributos = 1702
        FS_Contabilidade = 1703
        FS_Tributos = 1704
        SQLITE_Autenticador = 1705
        FS_Entidades = 1706
        FS_Importador = 1707
        FS_ContabilidadeConfig = 1708
        RestauranteCliente = 1709
        CondutorCliente = 1710
        BancoSqLite = 1711
        SistemaWeb = 1712
        Contabildiade = 1713
        Creditos = 1714
        EstoqueMensal = 1715
        Imposto = 1716
        NotasFiscais = 1717
        Tributario = 1718
        RegrasDeCreditos = 1719
        BoletoOnline = 1720
        CaixaReposicao = 1721
        ImportacaoNotaFiscalCompra = 1722
        GerenciadorIntegrador = 1723
        CrmProjecao = 1724
        VendasSite = 1725
        CmsBlog = 1726
        OrcamentoVenda = 1727
        FiscalizaMais = 1728
        Coringa = 1729
        CoringaSAT = 1730
        GestaoMercantil = 1731
        LoteServiceHB160 = 1732
        LoteServiceHB20 = 1733
        RedeLegal = 1734
        Financeiro_Pessoal = 1735
        Entidade = 1736
        Modulo = 1737
        Projetos = 1738
        BriviLioCurta = 1739
        BriviLioEDI = 1740
        FiscalAnotaAi = 1741
        Perfil = 1742
        FiscalPadrao = 1743
        ValorMovelVendas = 1744
        ValorMovelVendasFinanceiro = 1745
        ValorMovelFinanceiroPostgre = 1746
        ValorMovelInvetario = 1747
        ValorMovelLaudoTecnico = 1748
        ValorGinfes = 1749
        ValorMatricial = 1750
        ValorPadrao = 1751
        ValorPizzaria = 1752
        ValorMobileVendedor = 1753
        ValorMobileServidor = 1754
        ValorMobileEntregador = 1755
        ValorMobileMotorista = 1756
        BalcaoDeCheque = 1757
        EstoqueDLL = 1758
        EstoqueTabletAndroid = 1759
        EmissorDeNotasFiscais = 1760
        ControleDeSeguranca = 1761
        GNRE = 1762
        LAN = 1763
        FrenteDeLoja = 1764
        LogIntegrador = 1765
        TabletRestaurante = 1766
        Simplificado = 1767
        SPEDFiscal = 1768
        SpedPisCofins = 1769
        Faturamento_teste = 1770
        Financeiro_teste = 1771
        EstoqueLojas = 1772
        VeiculosWEB = 1773
        Licenca = 1774
        ControleDeArquivos = 1775
        Protocolo = 1776
        RestauranteDesktop = 1777
        CRMDesktop = 1778
        AutoatendimentoDesktop = 1779
        ProprietarioDesktop = 1780
        FinanceiroDesktop = 1781
        GestaoCooperativaDesktop = 1782
        TaxiDesktop = 1783
        FarmaciaDesktop = 1784
        MaquinaDeVendaDesktop = 1785
        DeliveryDesktop = 1786
        AutoPosto = 1787
        Cup = 1788
        PosPago = 1789
        BI = 1790
        CtaCorrente = 1791
        GeralERP = 1792
        Globalizacao = 1793
        Associacao = 1794
        VALOR_PDV = 1795
        VALOR_RETAGUARDA_DESKTOP = 1796
        VALOR_DFE = 1797
        VALOR_CTE_SERVER = 1798
        TAXAMENSAL = 1799
        EMISSAO_DFE = 1800
        PORTAL_WEB_CLIENTE = 1801
        PORTAL_ADMIN = 1802
        CONFIG = 1803
        CONTROLE_ANTI_FOFOCA = 1804
        AdmNet = 1805
        Agendador = 1806
        SintegraServer = 1807
        PafDFe = 1808
        ValorFidelidadeCliente = 1809
        SerialDFe = 1810
        FidelidadePetrobras = 1811
        Colibri = 1812
        MoBriviLio = 1813
        MoBriviLioPortaria = 1814
        NFCENTE = 1815
        ValorCloud = 1816
        ValorCloud_NFCE = 1817
        ValorCloudDesktopNFE = 1818
        ValorCloudWeb = 1819
        Organizador = 1820
        Tecnologia = 1821
        NotaFiscalEletronicaConsumidor = 1822
        ValorGym = 1823
        NotaFiscalEletronicaTransporte = 1824
        AcessoLivreAdministrador = 1825
        AcessoLivreAlunos = 1826
        CorretoraSeguros = 1827
        SBS = 1828
        Gesplan = 1829
        MobileAutoAtendimento = 1830
        PDVMobile = 1831
        MobileBalconista = 1832
        PDVGrafico = 1833
        Concessaria = 1834
        ValorBridge = 1835
        Aki = 1836
        Bombona = 1837
        OrdemDeCompra = 1838
        WebServer = 1839
        LMC = 1840
        Creditar = 1841
        FieldWeb = 1842
        Field = 1843
        Auditor = 1844
        Bolsas = 1845
        GestorDeContratos = 1846
        SPEDContabil = 1847
        BaseComum = 1848
        DocumentosFiscais = 1849
        Estatisticas = 1850
        Posicao = 1851
        Licenciamento = 1852
        RecepcaoDesktopPSW = 1853
        PedidoDesktop = 1854
        AutoAtendimentoWeb = 1855
        ServicosApiRest = 1856
        SistemaFinanceiroWeb = 1857
        AdministradorServidorBancoFirebird = 1858
        AdministradorServidorBancoPostgress = 1859
        AnalistaChamados = 1860
        ExportadorAutomaticoDados = 1861
        VendasOrcamentosApp = 1862
        ValorNoPalmTop = 1863
        ValorNFSe = 1864
        Trib = 1865
        Ssb = 1866
        Redes = 1867
        ValorMinhamercearia = 1868
        AutomacaoBancaria = 1869
        AutomacaoComercial = 1870
        PainelControle = 1871
        ContadorWEB = 1872
        ImportadorRMS = 1873
        Novo = 1874
        Pronto_Rapido = 1875
        ProntoFiscal = 1876
        RVA = 1877
        UNL = 1878
        CD_AldaRel = 1879
        DTM = 1880
        CWB = 1881
        ValorNFe_MVC = 1882
        GeradorNotaFiscais = 1883
        ValorMDFe_MVC = 1884
        GestaoDOF = 1885
        Acao = 1886
        ProvedorServicoWeb = 1887
        ProvedorDeDados = 1888
        AcaoOficial = 1889
        AcaoGerencial = 1890
        BriviLioDSC = 1891
        BriviLioTMS = 1892
        BrariTec = 1893
        BriviLioDXD = 1894
        BriviLioDCR = 1895
        NortaVan = 1896
        BriveVo = 1897
        GalmeRen = 1898
        Gartalin = 1899
        IxlaRix = 1900
        DordeTec = 1901
        CMC7 = 1902
        GestaoChamados = 1903
        ValorClienteAPI = 1904
        APIBriviLio = 1905
        ValorConsultaApi = 1906
        ValorCobote = 1907
        ParmRio = 1908
        AddOn = 1909
        ValorIntegrator = 1910
        ValorWebService = 1911
        ValorMT = 1912
        Retaguarda_PAF_ECF = 1913
        Retaguarda_PAF_MFD = 1914
        Retaguarda_PAF_NFCE = 1915
        ValorSAT = 1916
        SEFAZ = 1917
        CHAVE_LIBERACAO = 1918
        CONTROLLER = 1919
        DOMINIO_ACESSOSISTEMA = 1920
        GERENCIAMENTO_VENDA_AUTOMOTIVO = 1921
        GERENCIAMENTO_VENDA_FARMACIA = 1922
        GERENCIAMENTO_VENDA_DEFAULT = 1923
        TSERVIDOR = 1924
        APPCONTAEMPRESA = 1925
        APPCONTAOBRA = 1926
        PAINELADMINISTRATIVO = 1927
        CAIXALOJAFRENTE = 1928
        CONTROLEBACKOFFICE = 1929
        CONTROLEPESSOAL = 1930
        INTEGRACAOESTOQUE = 1931
        Sistema_BriviLio = 1932
        RPFinanceiro = 1933
        RPCliente = 1934
        RPAutomacao = 1935
        RPContadorWeb = 1936
        ValorCRM = 1937
        ValorBI = 1938
        ContabilidadeWeb = 1939
        ValorNFeWeb = 1940
        WinWay = 1941
        Contas_Pagar_Receber = 1942
        ControleTitulos = 1943
        ControleProducao = 1944
        LoteNCM = 1945
        SuprimentoMedicamento = 1946
        TabelaDominio = 1947
        Fornecimento = 1948
        FaturamentoCte = 1949
        Consultorio = 1950
        Laudos = 1951
        IRPF = 1952
        RecepcaoContabil = 1953
        GerenciaVeiculo = 1954
        RecepcaoPessoal = 1955
        ERP_Financeiro = 1956
        ERP_FilaDeTrabalho = 1957
        eOUV = 1958
        Petro = 1959
        NotaFiscal2 = 1960
        PAFECF = 1961
        Certificadora = 1962
        OrientadorInteligente = 1963
        BuscadorDeDocumentos = 1964
        MercP = 1965
        MercB = 1966
        Cris = 1967
        Prefeitura = 1968
        MercB2 = 1969
        MEDwin = 1970
        CML = 1971
        MovelAdm = 1972
        Malharia = 1973
        PostoNordeste = 1974
        PostoNordesteHemelton = 1975
        PostoNordesteMarcoEAmay = 1976
        eFinanceiro = 1977
        ePessoas = 1978
        eProjetos = 1979
        eAmbientacao = 1980
        ePublicacao = 1981
        eContabilidadePublica = 1982
        eBoleto = 1983
        eServidor_Arquivos = 1984
        eLicenciamento = 1985
        eValor = 1986
        INV = 1987
        HIS = 1988
        ORC = 1989
        GerenciarCadastrosBasicos = 1990
        Medicao = 1991
        ConfiguracaoSistema = 1992
        ONE = 1993
        Valor_Motorista = 1994
        Valor_Comercial = 1995
        Valor_Financeiro = 1996
        ValorAdm = 1997
        Valor_Comum = 1998
        Valor_Controlador = 1999
        BriviLio_Balcao = 2000
        ValorCTeOS = 2001
        ValorEscruturador = 2002
        gVARE = 2003
        Distribuidor = 2004
        DWValor = 2005
        ControleFiscal = 2006
        PlanoContaEmpresaAnterior = 2007
        ControleCheckList = 2008
        ControleOrdemServico = 2009
        Contador = 2010
        SACCRED = 2011
        SACCRED_FTI = 2012
        SACBJ = 2013
        TEF_MED = 2014
        TEF_DIAL = 2015
        SISLANCE = 2016
        BESC = 2017
        TRANSPODATA = 2018
        SGR = 2019
        Escolas = 2020
        InterATM = 2021
        SisArquivos = 2022
        Spool = 2023
        Licitacao = 2024
        GestorAcesso = 2025
        GestorFrota = 2026
        GestorCheckOutPDV = 2027
        WhatsApp = 2028
        GestorTarefas = 2029
        GestorNotificacoes = 2030
        Standard = 2031
        ValorNotas = 2032
        ValorTv = 2033
        ValorTvClient = 2034
        Condominio = 2035
        CorretorSeguros = 2036
        NFeConsumidor = 2037
        SmartServer = 2038
        SmartGuardian = 2039
        BAN = 2040
        CAR = 2041
        CNT = 2042
        CIA = 2043
        CTR = 2044
        ValorEST = 2045
        ValorGRF = 2046
        ValorSRV = 2047
        ValorFIS = 2048
        ValorCTB = 2049
        ValorMTR = 2050
        ValorBNC = 2051
        ValorBLT = 2052
        PARCERIA = 2053
        LOG = 2054
        ControleVeicular = 2055
        SistemaVirtual = 2056
        DeP = 2057
        ConferenciaAutomatica = 2058
        SistemaVirtualWeb = 2059
        SistemaGti = 2060
        GerenciamentoWeb = 2061
        VendaDeCombustivelPDV = 2062
        VendaDeCombustivelWEB = 2063
        Dados = 2064
        [TO] = 2065
        AdminDocumentos = 2066
        moFechamento = 2067
        moCliente = 2068
        moConfiguracao = 2069
        moContasPagar = 2070
        moContasReceber = 2071
        moEstoque = 2072
        moProduto = 2073
        moTransportador = 2074
        moProposta = 2075
        moPessoaFisica = 2076
        moPessoaJuridica = 2077
        BDESK = 2078
        RELACIONAMENTO = 2079
        DELIVERY = 2080
        MATRIZ_FILIAL = 2081
        BPO = 2082
        NFEENTRADA = 2083
        NFESERVICO = 2084
        NOTA_FISCAL_ELETRONICA = 2085
        CONTROLE_NEGOCIAL = 2086
        MODULO_WEB_SERVICE = 2087
        ValorVBS = 2088
        ControlePonto = 2089
        SPE = 2090
        AdministradorWeb = 2091
        View = 2092
        ControladorWeb = 2093
        GW = 2094
        ValorTurismo = 2095
        ValorAux = 2096
        ConsultaNFeDest = 2097
        GerenciadorBi = 2098
        GerenciadorOtica = 2099
        LoginUnificado = 2100
        ProtheusContabil = 2101
        SincronizadorGerenciador = 2102
        SincronizadorContador = 2103
        FinanceiroASCII = 2104
        FinanceiroMSSQLSERVER = 2105
        Valor_MongoDB = 2106
        CTeContinuo = 2107
        ValorMaster = 2108
        ValorOFX = 2109
        ValorOmega = 2110
        ValorRetaguarda = 2111
        TROPICO = 2112
        CORDOVA = 2113
        EXTRATOR = 2114
        WCF = 2115
        CINTO = 2116
        MercadoFacil = 2117
        ValorEscritorio = 2118
        ValorFit = 2119
        ValorX = 2120
        Project = 2121
        Fazenda = 2122
        ValorDeveres = 2123
        Apuracao = 2124
        Coletor = 2125
        CriadorDePista = 2126
        Negociador = 2127
        FOLHA_PAGTO = 2128
        Framework = 2129
        Serial = 2130
        Persistencia = 2131
        RetaguardaNet = 2132
        PontoVendaNet = 2133
        AgenteNet = 2134
        ServidorNet = 2135
        BlocoK = 2136
        Imobilizado_Custo = 2137
        Ambulancia = 2138
        Fundus = 2139
        Benner = 2140
        Ursus = 2141
        TomLight = 2142
        Generico = 2143
        Garantia = 2144
        VPNC = 2145
        Junior = 2146
        SMS = 2147
        SINTEGRA = 2148
        AcessoRAD = 2149
        Container = 2150
        Medicina = 2151
        ControleDeCombustivel = 2152
        Maquina = 2153
        Confinamento = 2154
        LocadoraDeMaquinas = 2155
        ProdAvicola = 2156
        Irrigacao = 2157
        Visitas = 2158
        GestaoWeb = 2159
        GestaoXamarin = 2160
        GrupoSinco = 2161
        MecaWeb = 2162
        ValorConsultaPublica = 2163
        ValorFaturamento = 2164
        ValorMigrador = 2165
        PortalEndNet = 2166
        DFeTeste = 2167
        cPadrao8 = 2168
        cPadrao16 = 2169
        cNFe = 2170
        cCTe = 2171
        cRecibo = 2172
        cMDFe = 2173
        cSerAutenticador = 2174
        cBoleto = 2175
        cSPREDFe = 2176
        cNFCom = 2177
        Mestre = 2178
        PedidoCompra = 2179
        PedidoVenda = 2180
        TrocaProduto = 2181
        BabyBook = 2182
        Consignado = 2183
        Digital = 2184
        Farma = 2185
        Credario = 2186
        Pesquisa = 2187
        Portaria_Web = 2188
        BarcodeIT_WebStation = 2189
        RHit = 2190
        EnergiaSolar = 2191
        HabilSites = 2192
        NF2 = 2193
        NXPro = 2194
        SelfService = 2195
        TOAccounting = 2196
        CTeSVR = 2197
        NFeSVR = 2198
        DA = 2199
        ValorDFeTeste = 2200
        Demonstracao = 2201
        ValorDFeLimitado = 2202
        ValorLocalhost = 2203
        ValorDFeSul = 2204
        ValorDFeSudeste = 2205
        ValorDFeTesteSudeste = 2206
        ValorDFeSincronizador = 2207
        ValorDFeSincronizadorBeta = 2208
        ContaPagarPagar = 2209
        ContaReceber = 2210
        Cotacao = 2211
        GestaoDocumental = 2212
        CTeEletronico = 2213
        ModCliente = 2214
        ModEstoque = 2215
        ModFinanceiro = 2216
        ModLogin = 2217
        ModPatio = 2218
        ModFiscal = 2219
        ModContabilidade = 2220
        ModGestor = 2221
        ModRecepcao = 2222
        ModRelatorios = 2223
        ModEcommerce = 2224
        PDVRetaguarda = 2225
        FiscoCompras = 2226
        ValorControllerMysql = 2227
        ValorControllerPostgres = 2228
        ValorControllerIBExpert = 2229
        ModuloBaseDados = 2230
        ModuloControleCaixa = 2231
        ModuloControleCheque = 2232
        ModuloFarmacia = 2233
        ModuloPDV = 2234
        ModuloFiscal = 2235
        ModuloRestaurante = 2236
        ModuloMovimentoDiario = 2237
        ModuloControleRefeicao = 2238
        ModuloSegurancaAlimentar = 2239
        ValorPaf = 2240
        ValorSPED = 2241
        ValorWebPdv = 2242
        ValorDesktopPdv = 2243
        ValorDesktopWeb = 2244
        ValorMobiFy = 2245
        Gerenciador = 2246
        Configuração = 2247
        Grafico = 2248
        Cidade = 2249
        WebServicePDV = 2250
        WebServiceModuloFiscal = 2251
        PMS = 2252
        SindicatoNET = 2253
        Postos = 2254
        SineET = 2255
        bit1 = 2256
        CadastrosEServicos = 2257
        AutoAtendimento = 2258
        Cartorio = 2259
        RETAGIL = 2260
        LANSOFT = 2261
        GERENCIALTOT = 2262
        REDE_SONDA = 2263
        Gerencia = 2264
        GerencialTI = 2265
        Hermes = 2266
        Geb = 2267
        gateway = 2268
        produtor = 2269
        mawdyPDV = 2270
        tokenCliente = 2271
        valorMG = 2272
        valorBA = 2273
        Diversos = 2274
        ValorSEF = 2275
        ValorBancario = 2276
        ConnectFaturaServicoECommerce = 2277
        TIIntegraCTE = 2278
        TIIntegraNFSE = 2279
        ComandaEletronica = 2280
        AtualizarArquivo = 2281
        OnLineLeitura = 2282
        ModuloAdministrativo = 2283
        ModuloOperacional = 2284
        ModuloSeguranca = 2285
        ModuloFinanceiroCaixa = 2286
        ModuloOperacionalColeta = 2287
        ModuloOperacionalEntrega = 2288
        ModuloOperCX = 2289
        ModuloRH = 2290
        ModuloComissao = 2291
        Executavel = 2292
        VisualizadorPublico = 2293
        WindowsAdmin = 2294
        WindowsPontoVenda = 2295
        ServicoWCF = 2296
        FonteCupomFiscal = 2297
        WindowsBalanca = 2298
        WindowsPaf = 2299
        WindowsReplicador = 2300
        ModuloComum = 2301
        BD_CMS = 2302
        BD_Controle = 2303
        Moar = 2304
        SICTF = 2305
        LogisticaReversa = 2306
        SNCMS = 2307
        Nimbi = 2308
        Nimbi2 = 2309
        Variás = 2310
        PontoDeVendaSefaz = 2311
        SCP = 2312
        PontoVendaFarma = 2313
        PlanoCota = 2314
        TabelaAuxiliar = 2315
        Arquivo = 2316
        Rotina = 2317
        ERPServico = 2318
        Conversor = 2319
        RestauranteMaitre = 2320
        Comanda = 2321
        Gerador = 2322
        Distribuidora = 2323
        ModuloDesktop = 2324
        ServicoEmail = 2325
        ServicoBoleto = 2326
        ServicoAgenda = 2327
        ServicoNFCe = 2328
        ServicoNFe = 2329
        ServicoCTe = 2330
        ServicoMDFe = 2331
        ServicoSINTEGRA = 2332
        FrenteDeCaixa = 2333
        SisCar = 2334
        FiscalCTe = 2335
        SisVenact = 2336
        NotasFiscaisEletronicas = 2337
        DESTDA = 2338
        Estoques = 2339
        Caixas = 2340
        ContratosDigitais = 2341
        DCTFConectividadeSocial = 2342
        NotasFiscaisServico = 2343
        CadastroCep = 2344
        CadastroTerceiros = 2345
        Blocox = 2346
        Audit = 2347
        ControleServidor = 2348
        GeradorDeCargaTributaria = 2349
        TaxaNetAdmin = 2350
        TaxaNetCompany = 2351
        GeradorDeCarga = 2352
        FOP = 2353
        EnviadorDeMensagem = 2354
        Canhoto = 2355
        BaixaTitulo = 2356
        WebSale = 2357
        Cob = 2358
        CobrePlus = 2359
        GerenciadorDePrecovenda = 2360
        GerenciadorDeFluxodeCaixa = 2361
        ClienteValor8 = 2362
        EstoqueMPPP = 2363
        IntegracaoValor10 = 2364
        IntegracaoTotvsRMEvtenor = 2365
        IntegracaoTotvsRMSyleTor_ObnoRex = 2366
        IntegracaoTotvsRMDalvoLio = 2367
        GestaoAdministrativa = 2368
        ControleDFes = 2369
        ControleSeguros = 2370
        ContasCorrentes = 2371
        RetaguardaWeb = 2372
        RetaguardaWin = 2373
        PedidoVirtual = 2374
        IntegracaoContabil = 2375
        appCliente = 2376
        DigiFisco = 2377
        AdministracaoContas = 2378
        ContabilidadeGerencial = 2379
        ProcessosRotinas = 2380
        Reembolso = 2381
        Cotacoes = 2382
        AdHoc = 2383
        ContratoDeVenda = 2384
        Compartilhamento = 2385
        ContaDigital = 2386
        MobileFaturamento = 2387
        MobileRH = 2388
        ControleDeService = 2389
        DominioSistema = 2390
        SuperControle = 2391
        SocioTorcedor = 2392
        ChecklistWeb = 2393
        Lava_a_Jato = 2394
        Oficina_Veicular = 2395
        Faturamento_NFSe = 2396
        LeitorOFX = 2397
        Procob = 2398
        APIRest = 2399
        DevTools = 2400
        SincronizadorDBs = 2401
        BatchSAT = 2402
        ValorSync = 2403
        CT_e = 2404
        ValorListagem = 2405
        PedidoDQ = 2406
        ControleCAT = 2407
        GFe = 2408
        SuporteEstoque = 2409
        Tributaria = 2410
        WebAdmin = 2411
        FinanceiroProprio = 2412
        Solus = 2413
        Sastech = 2414
        Taf = 2415
        Target = 2416
        MFlex = 2417
        AdqUnica = 2418
        MVA = 2419
        NFSeApp = 2420
        WebSEG = 2421
        WebWin = 2422
        WebApp = 2423
        WebLocador = 2424
        DistribuicaoDFe = 2425
        SincronizadorDFe = 2426
        PDV_Servidor = 2427
        PDV_Terminal = 2428
        ClienteHibrido = 2429
        ClienteWeb = 2430
        CteOs = 2431
        ClienteWeb2 = 2432
        IntegracaoTotvs = 2433
        BusinessIntelligence = 2434
        POSFactory = 2435
        BlendFactory = 2436
        Rating = 2437
        AnySell = 2438
        Processos = 2439
        CONTROLE_INTERNO = 2440
    End Enum

    Enum NoAndamentoBoleto
        Aguardando = 1
        Rejeitado = 2
        Baixado = 3
        Pago = 4
    End Enum

    ''' <summary>
    ''' Values grow with each step, and Concluido 9 is the highest. 6 to 8 are unused.
    ''' </summary>
    Enum NoAndamentoInventarioDeEstoque
        Iniciado = 1
        SelecionadoProdutos = 2
        ObtidoEstoqueSistema = 3
        ImpressoRelContagem = 4
        InformadoEstoqueFisico = 5
        Concluido = 9
    End Enum

    ''' <summary>
    ''' 7 is not defined.
    ''' </summary>
    Enum NoEspecieDoVolumeTransportado
        Bobinas = 1
        Caixa = 2
        Fardo = 3
        Palete = 4
        Sacos = 5
        Volumes = 6
        Granel = 8
    End Enum

    Enum NoLeiauteImportacao
        Cielo = 1
        Rede = 2
        GetnetV7 = 3
        Policard = 4
        GetnetV8 = 5
        Valecard = 6
        Sipag = 7
        Sitef = 8
    End Enum

    Enum NoModalidadeDoFrete
        PorContaDoEmitente = 0
        PorContaDoDestinatarioRemetente = 1
        PorContaDeTerceiros = 2
        SemFrete = 9
    End Enum

    ''' <summary>
    ''' Rfid 2 matches NoModoIdentificarFrentista. Funcionario 1 has no counterpart there, and there
    ''' is no 0 here.
    ''' </summary>
    Enum NoModoIdentificarCaixa
        Funcionario = 1
        Rfid = 2
    End Enum

    ''' <summary>
    ''' Values 1 and 3 match TipoOperacao. 2 is unused.
    ''' </summary>
    Enum NoOperacaoCheque
        Selecione = 0
        chequeDoEmitente = 1
        chequeDeTerceiro = 3
    End Enum

    Enum NoPagamentoDe
        OmitidoPagamentoDe = 0
        PagamentoDeConta = 1
        PagamentoDeDespesa = 2
    End Enum

    Enum NoPagamentoPor
        OmitidoPagamentoPor = 0
        PagamentoPorCcBancaria = 1
        PagamentoPorCcPessoa = 2
        PagamentoPorCaixa = 3
    End Enum

    Enum NoPlanobackup
        NaoDefinidoPlanoDeBackup = 0
        UmBackupComplentoPorDia = 1
        UmBackupCompletoPorSemana = 2
    End Enum

    ''' <summary>
    ''' The tens digit gives the kind: 1 is discount, 2 is increase, 3 is price basis. The units
    ''' digit gives percent (1) or amount (2). TipoAlteracaoPreco uses 1 to 4 with increases first,
    ''' so DescontoPercentual is 11 here and 3 there.
    ''' </summary>
    Enum NoTipoNegociacao
        DescontoPercentual = 11
        DescontoValor = 12
        AcrescimoPercentual = 21
        AcrescimoValor = 22
        PreçoFixo = 30
        UltimoCusto = 31
    End Enum

    Enum NoTipoParcelamento
        Administradora = 1
        Loja = 2
    End Enum

    ''' <summary>
    ''' Every value after NadaFazer is a distinct power of two, so any set of steps ORs into one
    ''' number that splits back uniquely. For example, AtualizarKardex Or IncluirTermoLMC is 1 + 128
    ''' = 129. There is no Flags attribute, so ToString of such a combination gives "129" rather
    ''' than member names. A new step must take the next power, 2048, to keep this property.
    ''' </summary>
    Enum NoTipoProcesso
        NadaFazer = 0
        AtualizarKardex = 1
        CalcularEstoqueSistemaTubulação = 2
        ObterEstoqueFisico = 4
        CalcularVendaMediaDeProdutosNoPeriodo = 8
        CalcularConsumo = 16
        AtualizarComissao = 32
        AtualizarMovimentoDiarioRecebivelCartao = 64
        IncluirTermoLMC = 128
        VerificarFechamentoFiscal = 256
        AtualizaSaldoLamcamentoCaixaGeral = 512
        AtualizaSaldoLancamentoContaBanco = 1024
    End Enum

    Enum NoTipolayout
        Indefinido = 0
        Aserco = 1
    End Enum

    Enum TipoContaAReceber
        ResgateCheque = 255
    End Enum

    ''' <summary>
    ''' There is no 0, so an unset field is no edit mode.
    ''' </summary>
    Enum TipoEdicao
        Inclusao = 1
        Alteracao = 2
        Consulta = 3
        Exclusao = 4
        Cancelamento = 5
        IncluindoItem = 6
        LancamentoAutomatico = 7
        DeEstoque = 8
        comDelete = 9
        ' Outros nomes com que as partes chamam a inclusão e a alteração.
        Incluir = Inclusao
        Incluindo = Inclusao
        edInsert = Inclusao
        Alterar = Alteracao
        Alterando = Alteracao
        Editando = Alteracao
        edUpdate = Alteracao
        ' Other names the code gives to these values.
        Novo = Inclusao
        nova = Inclusao
        NovoComId = Inclusao
        NOVO_OBJETO = Inclusao
        EdicaoNovoObjeto = Inclusao
        Incluido = Inclusao
        Inclusão = Inclusao
        tpInclusão = Inclusao
        _inclusao = Inclusao
        INCLUI = Inclusao
        INCLUCAO = Inclusao
        Inserir = Inclusao
        edInserir = Inclusao
        Insert = Inclusao
        Insercao = Inclusao
        InsercaoDeRegistro = Inclusao
        IncluindoRegistro = Inclusao
        EmInclusao = Inclusao
        TeInclusao = Inclusao
        TE_INCLUSAO = Inclusao
        tpedIncluir = Inclusao
        TipoIncluir = Inclusao
        TipoEdicaoIncluir = Inclusao
        pstrInclusao = Inclusao
        ModoInclusao = Inclusao
        Padrao = Inclusao
        Editar = Alteracao
        Edicao = Alteracao
        EdicaoAlterar = Alteracao
        Alterado = Alteracao
        Alteração = Alteracao
        tpAlteração = Alteracao
        _alteracao = Alteracao
        ALTERA = Alteracao
        tpedAlterar = Alteracao
        edAlterar = Alteracao
        Atualizar = Alteracao
        AtualizacaoDeRegistro = Alteracao
        AlterarAtualizar = Alteracao
        AlterandoRegistro = Alteracao
        EmAlteracao = Alteracao
        TeAlteracao = Alteracao
        TE_ALTERACAO = Alteracao
        TipoAlterar = Alteracao
        TipoEdicaoAlterar = Alteracao
        pstrAlteracao = Alteracao
        ModoAlteracao = Alteracao
        OBJETO_EXISTENTE = Alteracao
        Obtendo = Consulta
        Consultando = Consulta
        Excluir = Exclusao
        excluido = Exclusao
        Excluindo = Exclusao
    End Enum

    Enum TipoKardex
        ProdutoPVenda = 1
    End Enum

    Enum TipoOperacao
        ChequeDoEmitente = 1
        ChequeDeTerceiro = 3
    End Enum

    Enum TipoPagamento
        Balcao = 1
        Carteira = 2
        Bancaria = 3
    End Enum

    Enum TipoPropriedade
        Agregado = 0
        Independente = 1
        Outros = 2
    End Enum

    Enum TipoSangria
        Cofre = 1
        Capsula = 2
        Escritorio = 3
    End Enum

    Enum TipoTransportador
        TransportadorAutonomoDeCargaS = 1
        EmpresaDeTransporteDeCargas = 2
        CooperativaDeTransporteDeCargas = 3
    End Enum

    ''' <summary>
    ''' The tens digit matches Origem and OrigemContaAReceber. 11 to 14 belong to VendaACredito 10
    ''' and 21 to 23 to VendaAcertada 20, so value \ 10 * 10 gives the origin: 13 \ 10 * 10 = 10.
    ''' </summary>
    Enum TipoVenda
        AcreditoComCartao = 11
        AcreditoComPlaca = 12
        AcreditoComRequisicao = 13
        NotaCooperado = 14
        Acertada = 21
        AcertadaComEmissaoNF = 22
        AcertadaComNFSerieD = 23
        ImportadoXML = 60
        ' "Credito com placa", as the NFC-e sale's messages say.
        Crédito = AcreditoComPlaca
    End Enum

    Enum TomadorCTe
        Remetente = 0
        Expedidor = 1
        Recebedor = 2
        Destinatario = 3
    End Enum

    ''' <summary>
    ''' Andamento de um registro (PerdaComunicacaoBico: No_AndamentoRegistro, No_AndamentoImpressao).
    ''' </summary>
    Enum Andamento
        NãoExecutado = 0
        Executado = 1
    End Enum

    ''' <summary>
    ''' Same values as SituacaoPagamento.
    ''' </summary>
    Enum TipoSituacaoPagamento
        PagoParcialmente = 2
        PagoTotalmente = 3
    End Enum

    ''' <summary>
    ''' Same values as SituacaoCartaFrete: a received freight letter is released to be invoiced (2).
    ''' </summary>
    Enum TipoSituacaoCartaFrete
        Liberada = 2
    End Enum

    ''' <summary>
    ''' Recebimento.Tp_DocDebito, same values as TipoDocumentoDebito.
    ''' </summary>
    Enum TipoDocumento
        Recebimento = 10
        NotaFiscal = 20
    End Enum

    ''' <summary>
    ''' Same value as EstadoChequeTroco.EntregueComoTrocoAoCliente and NoHistoricoChequeTroco.FeitoTroco.
    ''' </summary>
    Enum TipoEstadoChequeTroco
        Utilizado = 4
    End Enum

    ''' <summary>
    ''' Same value as NoModoAutorizacaoRecebimento.Nenhum.
    ''' </summary>
    Enum TipoModoAutorizacaoRecebimento
        Nao = 0
    End Enum

    ''' <summary>
    ''' Cd_TipoRecebimento of the system's own payment types (NoTipoRecebimento).
    ''' </summary>
    Enum TipoInterno
        Dinheiro = 5
    End Enum

    ''' <summary>
    ''' Same values as TipoLancamento.
    ''' </summary>
    Enum TipoDebitoCredito
        Credito = 1
        Debito = 2
    End Enum

    ''' <summary>
    ''' ContaAReceber.Cd_Origem of a receivable the system creates; same value as TipoContaAReceber.
    ''' </summary>
    Enum OrigemInformacao
        ResgateCheque = 255
    End Enum

    ''' <summary>
    ''' Passed where the DAL takes its last filter (0 = no filter), so the query is returned whole.
    ''' </summary>
    Enum SelectAux
        DataReader = 0
    End Enum

    ''' <summary>
    ''' Almoxarifado 1, the stock the fuel and LMC code write to.
    ''' </summary>
    Enum SisAlmoxarifado
        Estoque = 1
    End Enum

    ''' <summary>
    ''' 0 is no tank line (what a fuelling without one writes).
    ''' </summary>
    Enum SisTubulacao
        DaPropriedade = 0
    End Enum

    ''' <summary>
    ''' Recebimento.Tp_DocDebito of a receipt tied to an outgoing note (TipoDocumentoDebito).
    ''' </summary>
    Enum TipoDocumentoFinanceiro
        NotaSaida = TipoDocumentoDebito.RecebimentoDeVenda
    End Enum

    ''' <summary>
    ''' Cd_TipoRecebimento of the system's cash receipt type (NoTipoRecebimento.Dinheiro).
    ''' </summary>
    Enum TipoRecebimento
        Caixa = NoTipoRecebimento.Dinheiro
        Executado = Caixa
    End Enum

    ''' <summary>
    ''' CdOperacao of a sale item, the note's own operation (OperacaoNotaSaida).
    ''' </summary>
    Enum Operacao
        Venda = OperacaoNotaSaida.OperacaoVendaComercializacao
    End Enum

    ''' <summary>
    ''' EmpresaUsuaria.No_TipoTributacaoFederal.
    ''' </summary>
    Enum TipoTributacaoFederal
        LucroPresumido = 1
    End Enum

    ''' <summary>
    ''' Names of StatusNFE values.
    ''' </summary>
    Enum EnumStatusNFe
        NFeEmProcessamento = StatusNFE.StatusNfeAEnviar
        NFeCanceladaPorSubstituicao = StatusNFE.CanceladaPorSubstituicao
    End Enum

    ''' <summary>
    ''' No_AndamentoVenda values (NoAndamentoVenda) of a sale not yet concluded.
    ''' </summary>
    Enum EnumAndamentoVenda
        VendaSalvaNFCe = NoAndamentoVenda.Vendendo
        VendaEmitidaNFCe = NoAndamentoVenda.PreparadaPEnvio
        VendaSalvaNFeParaFaturamentoPosterior = 6
    End Enum

    ''' <summary>
    ''' ChequeTroco.No_Estado, same values as EstadoChequeTroco.
    ''' </summary>
    Enum EnumStatusChequeTroco
        FeitoSuprimento = EstadoChequeTroco.FeitoSuprimento
        Saiu = EstadoChequeTroco.EntregueComoTrocoAoCliente
        Entrou = EstadoChequeTroco.RecebidoDeVoltaDoCliente
    End Enum

    ''' <summary>
    ''' CartaFrete.No_SituacaoCartaFrete, same values as SituacaoCartaFrete.
    ''' </summary>
    Enum EnumSituacaoCartaFrete
        Entrada_Ativa = SituacaoCartaFrete.Digitado
        Entrada_Baixada = SituacaoCartaFrete.Faturado
    End Enum

    ''' <summary>
    ''' CartaFrete.No_SituacaoCartaFrete, same values as SituacaoCartaFrete.
    ''' </summary>
    Enum enuSituacaoCartaFrete
        Faturada = SituacaoCartaFrete.Faturado
    End Enum

    ''' <summary>
    ''' Caixa.Cd_Situacao, same values as SituacaoCaixa.
    ''' </summary>
    Enum enuSituacaoCaixa
        Recebido = SituacaoCaixa.Conferido
    End Enum

    ''' <summary>
    ''' TransacaoTEF.No_TipoTransacao, same values as TipoTransacaoTEF.
    ''' </summary>
    Enum enuTipoTransacaoTEF
        Compra = TipoTransacaoTEF.Venda
    End Enum

    ''' <summary>
    ''' Cd_TipoRecebimento of the system's own receipt types (NoTipoRecebimento).
    ''' </summary>
    Enum enuModeloDinheiroDefault
        Dinheiro = NoTipoRecebimento.Dinheiro
        DescontoFidelidade = NoTipoRecebimento.PostoAki
    End Enum

    ''' <summary>
    ''' Code of a table in its PAF-ECF record checksum.
    ''' </summary>
    Enum TipoTabelasPafECF
        RecebimentoDeReceita = 1
    End Enum

    ''' <summary>
    ''' LanCCPessoa.Tp_Lancamento (a bill payment is written as 9).
    ''' </summary>
    Enum TipoLancamentoCC
        Recebimento = 10
    End Enum

    ''' <summary>
    ''' ResgateFidelidadeAdministradora.No_Andamento, same values as
    ''' AndamentoResgateFidelidadeAdministadora.
    ''' </summary>
    Enum StatusTransacaoResgateCashback
        Pendente = AndamentoResgateFidelidadeAdministadora.Pendente
        Autorizado = AndamentoResgateFidelidadeAdministadora.autorizado
        Cancelado = AndamentoResgateFidelidadeAdministadora.Cancelado
        Confirmado = AndamentoResgateFidelidadeAdministadora.Confirmado
    End Enum

End Class
