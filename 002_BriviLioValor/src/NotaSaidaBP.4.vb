' Reads outgoing-note records that match a set of optional filters and turns each result row into
' a NotaSaidaBO. The method first checks the caller's permission. It then gets a data-access
' object from FabricaDeDados and passes all filters, with BDados first, to that object's
' _consultar to obtain a DbDataReader. It walks the reader one row at a time, copying columns into
' a new object that shares the same BDados. The reader is closed in Finally, so it is released
' whether the loop completes or an exception escapes. Each column read is guarded against DBNull
' and falls back to a type-specific default.
Imports System.Data.Common
Imports BriviLio.Valor.Comum

Partial Public Class NotaSaidaBP

#Region "Consultar"

    ''' <summary>
    ''' Returns one NotaSaidaBO per row produced by the data layer, in the order the reader yields
    ''' them. The list is empty when no row matches. The optional parameters are not interpreted
    ''' here: their defaults (0, empty string, Nothing, False, and -1 for NoStatusNFe,
    ''' IcFazerEntrega and NoTop) are forwarded unchanged, so any meaning of those defaults as "no
    ''' filter" belongs to the DAL call. Adding a filter means adding it here and in that call in
    ''' the same position.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoNF As Integer = 0,
                                      Optional ByVal NoNota As Integer = 0, Optional ByVal DsChaveNfe As String = "",
                                      Optional ByVal DsChaveNfeOrigem As String = "", Optional ByVal DtEmissaoInicial As Date = Nothing,
                                      Optional ByVal DtEmissaoFinal As Date = Nothing, Optional ByVal NoStatusNFe As Integer = -1,
                                      Optional ByVal NmPessoaDestinatario As String = "", Optional ByVal CdCgcCpf As String = "",
                                      Optional ByVal IcNotaFiscalPendenteDeEnvioParaSefaz As Boolean = False,
                                      Optional ByVal IcNotaComXML As Boolean = False,
                                      Optional ByVal IcNotaEnviadaValidadaNoSefaz As Boolean = False,
                                      Optional ByVal IcFazerEntrega As Integer = -1,
                                      Optional ByVal DsListNotaSaida As String = "",
                                      Optional ByVal DsStatusNFe As String = "",
                                      Optional ByVal CdOperacao As Integer = 0,
                                      Optional ByVal CdCaixa As Integer = 0,
                                      Optional ByVal NoTop As Integer = -1) As List(Of NotaSaidaBO)

        ' The DAL is obtained through the INotaSaidaDAL interface from the factory. This method
        ' depends only on the interface's _consultar signature and on the column names it returns.
        Dim FabNotaSaida As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
        ' Starts as Nothing so that Finally can tell whether a reader was ever obtained. If the
        ' permission check throws, no reader exists and Close is skipped.
        Dim drNotaSaida As DbDataReader = Nothing
        ' Created before Try so that a query with zero rows still returns an empty list rather
        ' than Nothing.
        Dim nsl As New List(Of NotaSaidaBO)

        Try
            ' Permission is checked before any database access. A denied user gets an
            ' ErroGenericoException, which passes through the Catch below to the caller, and no
            ' query runs.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The arguments are positional and must stay in exactly the DAL's parameter order.
            ' Swapping two parameters of the same type, such as NoNota and CdTipoNF or CdOperacao
            ' and CdCaixa, compiles but filters on the wrong field. BDados is the same value later
            ' handed to each NotaSaidaBO.
            drNotaSaida = FabNotaSaida._consultar(BDados, CdPessoaUsuaria, CdTipoNF, NoNota, DsChaveNfe, DsChaveNfeOrigem, DtEmissaoInicial, DtEmissaoFinal, NoStatusNFe, NmPessoaDestinatario, CdCgcCpf, IcNotaFiscalPendenteDeEnvioParaSefaz, IcNotaComXML, IcNotaEnviadaValidadaNoSefaz, IcFazerEntrega, DsListNotaSaida, DsStatusNFe, CdOperacao, CdCaixa, NoTop)
            ' Read advances to the next row and returns False once the rows run out. With no
            ' matching rows, the body never runs and nsl stays empty.
            Do While drNotaSaida.Read
                ' Each row gets its own object built with this class's BDados, so the returned
                ' objects share that value with the consulting instance.
                Dim nso As New NotaSaidaBO(BDados)
                With nso
                    ' Each line follows the same pattern. It reads the column by name, compares it
                    ' with DBNull.Value, and either assigns the value or a default. Columns are
                    ' looked up by name, so every name below must appear in the DAL's result set,
                    ' or the reader's indexer throws. The Object returned by the indexer is
                    ' converted implicitly to the property's type. A column whose stored type
                    ' cannot convert fails at run time with a cast error, not at compile time.
                    If drNotaSaida("Cd_Caixa") IsNot DBNull.Value Then .CdCaixa = drNotaSaida("Cd_Caixa") Else .CdCaixa = 0
                    ' Cd_Cfop is treated as text and defaults to String.Empty, unlike the numeric
                    ' Cd_ codes around it, which default to 0.
                    If drNotaSaida("Cd_Cfop") IsNot DBNull.Value Then .CdCfop = drNotaSaida("Cd_Cfop") Else .CdCfop = String.Empty
                    If drNotaSaida("Cd_ContaAReceber") IsNot DBNull.Value Then .CdContaAReceber = drNotaSaida("Cd_ContaAReceber") Else .CdContaAReceber = 0
                    If drNotaSaida("Cd_Operacao") IsNot DBNull.Value Then .CdOperacao = drNotaSaida("Cd_Operacao") Else .CdOperacao = 0
                    If drNotaSaida("Cd_Pessoa") IsNot DBNull.Value Then .CdPessoa = drNotaSaida("Cd_Pessoa") Else .CdPessoa = 0
                    If drNotaSaida("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = drNotaSaida("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If drNotaSaida("Cd_SequencialNota") IsNot DBNull.Value Then .CdSequencialNota = drNotaSaida("Cd_SequencialNota") Else .CdSequencialNota = 0
                    If drNotaSaida("Cd_TipoNF") IsNot DBNull.Value Then .CdTipoNF = drNotaSaida("Cd_TipoNF") Else .CdTipoNF = 0
                    If drNotaSaida("Cd_Transportador") IsNot DBNull.Value Then .CdTransportador = drNotaSaida("Cd_Transportador") Else .CdTransportador = 0
                    If drNotaSaida("Cd_CartaoFidelidade") IsNot DBNull.Value Then .CdCartaoFidelidade = drNotaSaida("Cd_CartaoFidelidade") Else .CdCartaoFidelidade = 0
                    If drNotaSaida("Cd_TipoVenda") IsNot DBNull.Value Then .CdTipoVenda = drNotaSaida("Cd_TipoVenda") Else .CdTipoVenda = 0
                    If drNotaSaida("Cd_Vendedor") IsNot DBNull.Value Then .CdVendedor = drNotaSaida("Cd_Vendedor") Else .CdVendedor = 0
                    ' Id_Empenho and Cd_Veiculo are read as text, so a null becomes String.Empty
                    ' rather than 0.
                    If drNotaSaida("Id_Empenho") IsNot DBNull.Value Then .IdEmpenho = drNotaSaida("Id_Empenho") Else .IdEmpenho = String.Empty
                    If drNotaSaida("Cd_Veiculo") IsNot DBNull.Value Then .CdVeiculo = drNotaSaida("Cd_Veiculo") Else .CdVeiculo = String.Empty
                    If drNotaSaida("Ds_ChaveNfe") IsNot DBNull.Value Then .DsChaveNfe = drNotaSaida("Ds_ChaveNfe") Else .DsChaveNfe = String.Empty
                    If drNotaSaida("Ds_ChaveNfeOrigem") IsNot DBNull.Value Then .DsChaveNfeOrigem = drNotaSaida("Ds_ChaveNfeOrigem") Else .DsChaveNfeOrigem = String.Empty
                    If drNotaSaida("Ds_ImpostoIBPT") IsNot DBNull.Value Then .DsImpostoIBPT = drNotaSaida("Ds_ImpostoIBPT") Else .DsImpostoIBPT = String.Empty
                    If drNotaSaida("Ds_LoteSefaz") IsNot DBNull.Value Then .DsLoteSefaz = drNotaSaida("Ds_LoteSefaz") Else .DsLoteSefaz = String.Empty
                    If drNotaSaida("Ds_MotivoRejeicao") IsNot DBNull.Value Then .DsMotivoRejeicao = drNotaSaida("Ds_MotivoRejeicao") Else .DsMotivoRejeicao = String.Empty
                    If drNotaSaida("Ds_ProtocoloCancelamento") IsNot DBNull.Value Then .DsProtocoloCancelamento = drNotaSaida("Ds_ProtocoloCancelamento") Else .DsProtocoloCancelamento = String.Empty
                    If drNotaSaida("Ds_ProtocoloNfe") IsNot DBNull.Value Then .DsProtocoloNfe = drNotaSaida("Ds_ProtocoloNfe") Else .DsProtocoloNfe = String.Empty
                    ' Date columns fall back to Nothing. When the target property is a Date, that
                    ' becomes the type's default value rather than a null, so callers cannot tell
                    ' a null column from that default.
                    If drNotaSaida("Dt_Emissao") IsNot DBNull.Value Then .dtEmissao = drNotaSaida("Dt_Emissao") Else .dtEmissao = Nothing
                    If drNotaSaida("Dt_Saida") IsNot DBNull.Value Then .DtSaida = drNotaSaida("Dt_Saida") Else .DtSaida = Nothing
                    If drNotaSaida("Dt_Vencimento") IsNot DBNull.Value Then .DtVencimento = drNotaSaida("Dt_Vencimento") Else .DtVencimento = Nothing
                    ' Fl_ and most Ic_ flag columns default to False when null.
                    If drNotaSaida("Fl_FatUnicoCupom") IsNot DBNull.Value Then .FlFatUnicoCupom = drNotaSaida("Fl_FatUnicoCupom") Else .FlFatUnicoCupom = False
                    If drNotaSaida("Fl_FatVariosCupons") IsNot DBNull.Value Then .FlFatVariosCupons = drNotaSaida("Fl_FatVariosCupons") Else .FlFatVariosCupons = False
                    If drNotaSaida("Fl_NfServicosDeCupom") IsNot DBNull.Value Then .FlNfServicosDeCupom = drNotaSaida("Fl_NfServicosDeCupom") Else .FlNfServicosDeCupom = False
                    If drNotaSaida("Hr_Emissao") IsNot DBNull.Value Then .HrEmissao = drNotaSaida("Hr_Emissao") Else .HrEmissao = String.Empty
                    If drNotaSaida("Ic_Cancelada") IsNot DBNull.Value Then .IcCancelada = drNotaSaida("Ic_Cancelada") Else .IcCancelada = False
                    If drNotaSaida("Ic_Concluido") IsNot DBNull.Value Then .IcConcluido = drNotaSaida("Ic_Concluido") Else .IcConcluido = False
                    ' Unlike the other Ic_ columns, Ic_DestacadoIcmsST defaults to 0 rather than
                    ' False. Its descriptive text is read separately from Ds_DestacadoIcmsST
                    ' further down.
                    If drNotaSaida("Ic_DestacadoIcmsST") IsNot DBNull.Value Then .IcDestacadoIcmsST = drNotaSaida("Ic_DestacadoIcmsST") Else .IcDestacadoIcmsST = 0
                    If drNotaSaida("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = drNotaSaida("Ic_Sincronizado") Else .IcSincronizado = False
                    If drNotaSaida("Nm_IdCliente") IsNot DBNull.Value Then .NmIdCliente = drNotaSaida("Nm_IdCliente") Else .NmIdCliente = String.Empty
                    If drNotaSaida("Nm_Observacao") IsNot DBNull.Value Then .NmObservacao = drNotaSaida("Nm_Observacao") Else .NmObservacao = String.Empty
                    ' Numeric counters and codes such as No_ChecksumPAF, No_CupomFinal and No_Km
                    ' default to 0 when null.
                    If drNotaSaida("No_ChecksumPAF") IsNot DBNull.Value Then .NoChecksumPAF = drNotaSaida("No_ChecksumPAF") Else .NoChecksumPAF = 0
                    If drNotaSaida("No_CupomFinal") IsNot DBNull.Value Then .NoCupomFinal = drNotaSaida("No_CupomFinal") Else .NoCupomFinal = 0
                    If drNotaSaida("No_Km") IsNot DBNull.Value Then .NoKm = drNotaSaida("No_Km") Else .NoKm = 0
                    If drNotaSaida("No_Nota") IsNot DBNull.Value Then .NoNota = drNotaSaida("No_Nota") Else .NoNota = 0
                    ' A null No_StatusNFe is stored as 0, not -1. So a 0 in a loaded object does
                    ' not correspond to the -1 default used for the NoStatusNFe filter parameter.
                    If drNotaSaida("No_StatusNFe") IsNot DBNull.Value Then .NoStatusNFe = drNotaSaida("No_StatusNFe") Else .NoStatusNFe = 0
                    ' The Tx_ and Vl_ columns that follow are rates and amounts. Each defaults to
                    ' 0 when null, so a missing amount and a real zero look the same to callers.
                    If drNotaSaida("Tx_Iss") IsNot DBNull.Value Then .TxIss = drNotaSaida("Tx_Iss") Else .TxIss = 0
                    If drNotaSaida("Vl_Acrescimo") IsNot DBNull.Value Then .VlAcrescimo = drNotaSaida("Vl_Acrescimo") Else .VlAcrescimo = 0
                    If drNotaSaida("Vl_BasCalIcms") IsNot DBNull.Value Then .VlBasCalIcms = drNotaSaida("Vl_BasCalIcms") Else .VlBasCalIcms = 0
                    If drNotaSaida("Vl_BasCalIcmsST") IsNot DBNull.Value Then .VlBasCalIcmsST = drNotaSaida("Vl_BasCalIcmsST") Else .VlBasCalIcmsST = 0
                    If drNotaSaida("Vl_BasCalIss") IsNot DBNull.Value Then .VlBasCalIss = drNotaSaida("Vl_BasCalIss") Else .VlBasCalIss = 0
                    If drNotaSaida("Vl_BaseCalculoIcmsStAnterior") IsNot DBNull.Value Then .VlBaseCalculoIcmsStAnterior = drNotaSaida("Vl_BaseCalculoIcmsStAnterior") Else .VlBaseCalculoIcmsStAnterior = 0
                    If drNotaSaida("Vl_Desconto") IsNot DBNull.Value Then .VlDesconto = drNotaSaida("Vl_Desconto") Else .VlDesconto = 0
                    If drNotaSaida("Vl_Frete") IsNot DBNull.Value Then .VlFrete = drNotaSaida("Vl_Frete") Else .VlFrete = 0
                    If drNotaSaida("Vl_Icms") IsNot DBNull.Value Then .VlIcms = drNotaSaida("Vl_Icms") Else .VlIcms = 0
                    If drNotaSaida("Vl_IcmsST") IsNot DBNull.Value Then .VlIcmsST = drNotaSaida("Vl_IcmsST") Else .VlIcmsST = 0
                    If drNotaSaida("Vl_IcmsStAnterior") IsNot DBNull.Value Then .VlIcmsStAnterior = drNotaSaida("Vl_IcmsStAnterior") Else .VlIcmsStAnterior = 0
                    If drNotaSaida("Vl_IPI") IsNot DBNull.Value Then .VlIPI = drNotaSaida("Vl_IPI") Else .VlIPI = 0
                    If drNotaSaida("Vl_Isentas") IsNot DBNull.Value Then .VlIsentas = drNotaSaida("Vl_Isentas") Else .VlIsentas = 0
                    If drNotaSaida("Vl_Iss") IsNot DBNull.Value Then .VlIss = drNotaSaida("Vl_Iss") Else .VlIss = 0
                    If drNotaSaida("Vl_IssRetido") IsNot DBNull.Value Then .VlIssRetido = drNotaSaida("Vl_IssRetido") Else .VlIssRetido = 0
                    If drNotaSaida("Vl_OutrasDespesas") IsNot DBNull.Value Then .VlOutrasDespesas = drNotaSaida("Vl_OutrasDespesas") Else .VlOutrasDespesas = 0
                    If drNotaSaida("Vl_Seguro") IsNot DBNull.Value Then .VlSeguro = drNotaSaida("Vl_Seguro") Else .VlSeguro = 0
                    If drNotaSaida("Vl_SubTrib") IsNot DBNull.Value Then .VlSubTrib = drNotaSaida("Vl_SubTrib") Else .VlSubTrib = 0
                    If drNotaSaida("Vl_Total") IsNot DBNull.Value Then .VlTotal = drNotaSaida("Vl_Total") Else .VlTotal = 0
                    If drNotaSaida("Vl_TotalLiquido") IsNot DBNull.Value Then .VlTotalLiquido = drNotaSaida("Vl_TotalLiquido") Else .VlTotalLiquido = 0
                    If drNotaSaida("Vl_TotProd") IsNot DBNull.Value Then .VlTotProd = drNotaSaida("Vl_TotProd") Else .VlTotProd = 0
                    If drNotaSaida("Vl_TotSer") IsNot DBNull.Value Then .VlTotSer = drNotaSaida("Vl_TotSer") Else .VlTotSer = 0

                    ' Descriptive text columns such as Ds_Operacao and Ds_StatusNFe are read like
                    ' the rest and fall back to String.Empty.
                    If drNotaSaida("Ds_Operacao") IsNot DBNull.Value Then .DsOperacao = drNotaSaida("Ds_Operacao") Else .DsOperacao = String.Empty

                    If drNotaSaida("Ds_DestacadoIcmsST") IsNot DBNull.Value Then .DsDestacadoIcmsST = drNotaSaida("Ds_DestacadoIcmsST") Else .DsDestacadoIcmsST = String.Empty

                    If drNotaSaida("Ds_StatusNFe") IsNot DBNull.Value Then .DsStatusNFe = drNotaSaida("Ds_StatusNFe") Else .DsStatusNFe = String.Empty
                    If drNotaSaida("Ds_Abertura") IsNot DBNull.Value Then .DsAbertura = drNotaSaida("Ds_Abertura") Else .DsAbertura = String.Empty

                    ' No_Sequencial is treated as text here, defaulting to String.Empty despite
                    ' its No_ prefix.
                    If drNotaSaida("No_Sequencial") IsNot DBNull.Value Then .NoSequencial = drNotaSaida("No_Sequencial") Else .NoSequencial = String.Empty
                    If drNotaSaida("Nm_Pessoa") IsNot DBNull.Value Then .NmPessoa = drNotaSaida("Nm_Pessoa") Else .NmPessoa = String.Empty
                    If drNotaSaida("Cd_CgcCpf") IsNot DBNull.Value Then .CdCgcCpf = drNotaSaida("Cd_CgcCpf") Else .CdCgcCpf = String.Empty
                    If drNotaSaida("Cd_IEstRg") IsNot DBNull.Value Then .CdIEstRg = drNotaSaida("Cd_IEstRg") Else .CdIEstRg = String.Empty

                    ' Dt_LimiteTransmissaoNf and Dt_Faturamento follow the same date rule as
                    ' Dt_Emissao, becoming Nothing when null.
                    If drNotaSaida("Dt_LimiteTransmissaoNf") IsNot DBNull.Value Then .DtLimiteTransmissaoNf = drNotaSaida("Dt_LimiteTransmissaoNf") Else .DtLimiteTransmissaoNf = Nothing
                    If drNotaSaida("Dt_Faturamento") IsNot DBNull.Value Then .DtFaturamento = drNotaSaida("Dt_Faturamento") Else .DtFaturamento = Nothing
                    If drNotaSaida("Ds_SerieComputador") IsNot DBNull.Value Then .DsSerieComputador = drNotaSaida("Ds_SerieComputador") Else .DsSerieComputador = String.Empty

                    If drNotaSaida("Cd_CaixaOrigem") IsNot DBNull.Value Then .CdCaixaOrigem = drNotaSaida("Cd_CaixaOrigem") Else .CdCaixaOrigem = 0
                    ' Ic_FazerEntrega defaults to False here, although the matching filter
                    ' parameter is an Integer with -1 as its default. The stored column and the
                    ' filter argument use different value conventions.
                    If drNotaSaida("Ic_FazerEntrega") IsNot DBNull.Value Then .IcFazerEntrega = drNotaSaida("Ic_FazerEntrega") Else .IcFazerEntrega = False
                    If drNotaSaida("No_AndamentoEntrega") IsNot DBNull.Value Then .NoAndamentoEntrega = drNotaSaida("No_AndamentoEntrega") Else .NoAndamentoEntrega = 0
                    If drNotaSaida("Nm_Transportador") IsNot DBNull.Value Then .NmTransportador = drNotaSaida("Nm_Transportador") Else .NmTransportador = String.Empty
                    If drNotaSaida("Nm_Bairro") IsNot DBNull.Value Then .NmBairro = drNotaSaida("Nm_Bairro") Else .NmBairro = String.Empty
                    ' No_SenhaChamadaCliente and the entrega-related values read next default to
                    ' 0, and Ic_ParaViagem defaults to False.
                    If drNotaSaida("No_SenhaChamadaCliente") IsNot DBNull.Value Then .NoSenhaChamadaCliente = drNotaSaida("No_SenhaChamadaCliente") Else .NoSenhaChamadaCliente = 0
                    If drNotaSaida("Vl_Entrega") IsNot DBNull.Value Then .VlEntrega = drNotaSaida("Vl_Entrega") Else .VlEntrega = 0
                    If drNotaSaida("Tx_Desconto") IsNot DBNull.Value Then .TxDesconto = drNotaSaida("Tx_Desconto") Else .TxDesconto = 0
                    If drNotaSaida("Ic_ParaViagem") IsNot DBNull.Value Then .IcParaViagem = drNotaSaida("Ic_ParaViagem") Else .IcParaViagem = False
                    If drNotaSaida("No_TipoPessoa") IsNot DBNull.Value Then .NoTipoPessoa = drNotaSaida("No_TipoPessoa") Else .NoTipoPessoa = 0

                    ' Ds_XML is the one text column that falls back to Nothing instead of
                    ' String.Empty. Code using DsXML must check for Nothing before calling string
                    ' members on it.
                    If drNotaSaida("Ds_XML") IsNot DBNull.Value Then .DsXML = drNotaSaida("Ds_XML") Else .DsXML = Nothing

                    ' Ic_Faturado defaults to False and Ds_MesAnoReferencia to String.Empty.
                    ' Dt_EfetuadoFaturamento becomes Nothing when null, like the other dates.
                    If drNotaSaida("Ic_Faturado") IsNot DBNull.Value Then .IcFaturado = drNotaSaida("Ic_Faturado") Else .IcFaturado = False
                    If drNotaSaida("Ds_MesAnoReferencia") IsNot DBNull.Value Then .DsMesAnoReferencia = drNotaSaida("Ds_MesAnoReferencia") Else .DsMesAnoReferencia = String.Empty
                    If drNotaSaida("Dt_EfetuadoFaturamento") IsNot DBNull.Value Then .DtEfetuadoFaturamento = drNotaSaida("Dt_EfetuadoFaturamento") Else .DtEfetuadoFaturamento = Nothing
                    ' The kilometre and consumption values No_KmAnterior, Qt_MediaKmPorLitro and
                    ' Qt_KmRodado are copied as stored and default to 0. Nothing here derives one
                    ' from another.
                    If drNotaSaida("No_KmAnterior") IsNot DBNull.Value Then .NoKmAnterior = drNotaSaida("No_KmAnterior") Else .NoKmAnterior = 0
                    If drNotaSaida("Qt_MediaKmPorLitro") IsNot DBNull.Value Then .QtMediaKmPorLitro = drNotaSaida("Qt_MediaKmPorLitro") Else .QtMediaKmPorLitro = 0
                    If drNotaSaida("Qt_KmRodado") IsNot DBNull.Value Then .QtKmRodado = drNotaSaida("Qt_KmRodado") Else .QtKmRodado = 0
                    If drNotaSaida("No_Requisicao") IsNot DBNull.Value Then .NoRequisicao = drNotaSaida("No_Requisicao") Else .NoRequisicao = 0
                    If drNotaSaida("Nm_Motorista") IsNot DBNull.Value Then .NmMotorista = drNotaSaida("Nm_Motorista") Else .NmMotorista = String.Empty
                    If drNotaSaida("Ds_Pedido") IsNot DBNull.Value Then .DsPedido = drNotaSaida("Ds_Pedido") Else .DsPedido = String.Empty
                    If drNotaSaida("Nm_Computador") IsNot DBNull.Value Then .NmComputador = drNotaSaida("Nm_Computador") Else .NmComputador = String.Empty
                    If drNotaSaida("Nm_PessoaCaixa") IsNot DBNull.Value Then .NmPessoaCaixa = drNotaSaida("Nm_PessoaCaixa") Else .NmPessoaCaixa = String.Empty
                    If drNotaSaida("Nm_ClienteVeiculo") IsNot DBNull.Value Then .NmClienteVeiculo = drNotaSaida("Nm_ClienteVeiculo") Else .NmClienteVeiculo = String.Empty


                    ' Ds_TipoNF and Dt_VencimentoContaAReceber are read like the other text and
                    ' date columns.
                    If drNotaSaida("Ds_TipoNF") IsNot DBNull.Value Then .DsTipoNF = drNotaSaida("Ds_TipoNF") Else .DsTipoNF = String.Empty
                    If drNotaSaida("Dt_VencimentoContaAReceber") IsNot DBNull.Value Then .DtVencimentoContaAReceber = drNotaSaida("Dt_VencimentoContaAReceber") Else .DtVencimentoContaAReceber = Nothing

                    If drNotaSaida("Nm_PessoaVendedor") IsNot DBNull.Value Then .NmPessoaVendedor = drNotaSaida("Nm_PessoaVendedor") Else .NmPessoaVendedor = String.Empty
                    If drNotaSaida("Dt_Abertura") IsNot DBNull.Value Then .DtAbertura = drNotaSaida("Dt_Abertura") Else .DtAbertura = Nothing

                    ' The transport columns (modalidade, espécie, volume and weights) default to 0
                    ' or String.Empty. No check relates Qt_PesoLiquido to Qt_PesoBruto.
                    If drNotaSaida("No_ModalidadeDoFrete") IsNot DBNull.Value Then .NoModalidadeDoFrete = drNotaSaida("No_ModalidadeDoFrete") Else .NoModalidadeDoFrete = 0
                    If drNotaSaida("Ds_EspecieDoVolumeTransportado") IsNot DBNull.Value Then .DsEspecieDoVolumeTransportado = drNotaSaida("Ds_EspecieDoVolumeTransportado") Else .DsEspecieDoVolumeTransportado = String.Empty
                    If drNotaSaida("Qt_VolumeTransportado") IsNot DBNull.Value Then .QtVolumeTransportado = drNotaSaida("Qt_VolumeTransportado") Else .QtVolumeTransportado = 0
                    If drNotaSaida("Qt_PesoLiquido") IsNot DBNull.Value Then .QtPesoLiquido = drNotaSaida("Qt_PesoLiquido") Else .QtPesoLiquido = 0
                    If drNotaSaida("Qt_PesoBruto") IsNot DBNull.Value Then .QtPesoBruto = drNotaSaida("Qt_PesoBruto") Else .QtPesoBruto = 0
                    If drNotaSaida("Ds_ChaveDaNotaSubstituta") IsNot DBNull.Value Then .DsChaveDaNotaSubstituta = drNotaSaida("Ds_ChaveDaNotaSubstituta") Else .DsChaveDaNotaSubstituta = String.Empty

                    ' Qt_ItensNota is taken from the result row as given and is not counted here.
                    If drNotaSaida("Cd_Destinatario") IsNot DBNull.Value Then .CdDestinatario = drNotaSaida("Cd_Destinatario") Else .CdDestinatario = 0
                    If drNotaSaida("Qt_ItensNota") IsNot DBNull.Value Then .QtItensNota = drNotaSaida("Qt_ItensNota") Else .QtItensNota = 0

                    ' No_AndamentoVenda and No_CheckSum are the last columns copied for the row.
                    ' Like the other numeric columns, a null becomes 0.
                    If drNotaSaida("No_AndamentoVenda") IsNot DBNull.Value Then .NoAndamentoVenda = drNotaSaida("No_AndamentoVenda") Else .NoAndamentoVenda = 0
                    If drNotaSaida("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = drNotaSaida("No_CheckSum") Else .NoCheckSum = 0


                End With
                ' The object is added only after all its columns were copied. If any read or
                ' conversion throws partway, that row's object is not added and the whole call
                ' fails without returning the rows already built.
                nsl.Add(nso)
            Loop
        Catch ex As Exception
            ' Any failure is raised again to the caller, including the permission error, a missing
            ' column or a bad conversion. No partial list is returned in that case.
            Throw ex
        Finally
            ' Runs on both success and failure, so the reader is closed as soon as the method
            ' leaves Try. The Nothing check covers the case where the DAL was never called.
            If drNotaSaida IsNot Nothing Then drNotaSaida.Close()
        End Try

        ' Reached only when every row was read without error. The list holds the rows in reader
        ' order and may be empty.
        Return nsl
    End Function

#End Region


End Class
