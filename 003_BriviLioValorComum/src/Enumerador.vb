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
    End Enum


    Enum TipoCaixa
        Pista = 1
        TrocaDeOleo = 2
        Lavacao = 3
        Escritorio = 4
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
    End Enum

    Enum TomadorCTe
        Remetente = 0
        Expedidor = 1
        Recebedor = 2
        Destinatario = 3
    End Enum

End Class
