' Compiled only when the SQLSERVER symbol is 1, this part of NotaSaidaDALSqlServer writes one
' NotaSaidaBO to SQL Server as a new row. _incluir takes a prepared insert command from
' _consultarComandoIncluir on the connection held by BDados. It then copies each property of the
' business object into the parameter of the same name, turning each property's "not set" value
' (zero, Nothing, empty string or DBNull, depending on the field) into a database NULL. Finally it
' runs the command once, and wraps SQL Server errors so that the parameter values travel with the
' exception.
#If SQLSERVER = 1 Then
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

Partial Public Class NotaSaidaDALSqlServer
    Implements INotaSaidaDAL

#Region "_incluir"
    ''' <summary>
    ''' Inserts the note described by NotaSaidaBO through the connection in BDados and returns
    ''' nothing. The object is only read here, so any identity or default the database creates is
    ''' not copied back into it. Every parameter is looked up by name, so the order of the blocks
    ''' below does not matter, but each name must exist in the command built by
    ''' _consultarComandoIncluir.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef NotaSaidaBO As Valor.NotaSaidaBO) Implements INotaSaidaDAL._incluir

        Dim Comm As DbCommand

        ' The command comes already prepared with its parameter collection. If any name used below
        ' is missing from it, the by-name indexer throws before the insert runs, and nothing is
        ' written.
        Comm = _consultarComandoIncluir(BDados.Conexao)

        ' Three tests decide NULL below. Code fields use zero. Strings use either IsNot Nothing,
        ' which keeps "", or a VB string comparison with "" or Nothing, where Nothing and "" both
        ' count as empty. Numeric and flag values pass unless they hold DBNull.
        With NotaSaidaBO

            ' Zero stands for "no user", so the column gets NULL rather than 0. For example,
            ' CdPessoaUsuaria = 15 writes 15, and CdPessoaUsuaria = 0 writes NULL.
            If Not .CdPessoaUsuaria = 0 Then
                Comm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If Not .CdTipoNF = 0 Then
                Comm.Parameters("@Cd_TipoNF").Value = .CdTipoNF
            Else
                Comm.Parameters("@Cd_TipoNF").Value = Convert.DBNull
            End If

            ' The note number follows the same rule as the codes, so a note number of 0 cannot be
            ' stored and becomes NULL.
            If Not .NoNota = 0 Then
                Comm.Parameters("@No_Nota").Value = .NoNota
            Else
                Comm.Parameters("@No_Nota").Value = Convert.DBNull
            End If

            If Not .CdCaixa = 0 Then
                Comm.Parameters("@Cd_Caixa").Value = .CdCaixa
            Else
                Comm.Parameters("@Cd_Caixa").Value = Convert.DBNull
            End If

            ' Only Nothing becomes NULL here. An empty string is sent as "", so the column can end
            ' up holding an empty CFOP code instead of NULL.
            If .CdCfop IsNot Nothing Then
                Comm.Parameters("@Cd_Cfop").Value = .CdCfop
            Else
                Comm.Parameters("@Cd_Cfop").Value = Convert.DBNull
            End If

            If Not .CdContaAReceber = 0 Then
                Comm.Parameters("@Cd_ContaAReceber").Value = .CdContaAReceber
            Else
                Comm.Parameters("@Cd_ContaAReceber").Value = Convert.DBNull
            End If

            ' Unlike the code fields around it, this one is tested for DBNull rather than zero. A
            ' zero operation code is therefore written as 0, and only DBNull.Value in the property
            ' produces NULL.
            If Not IsDBNull(.CdOperacao) Then
                Comm.Parameters("@Cd_Operacao").Value = .CdOperacao
            Else
                Comm.Parameters("@Cd_Operacao").Value = Convert.DBNull
            End If

            If Not .CdPessoa = 0 Then
                Comm.Parameters("@Cd_Pessoa").Value = .CdPessoa
            Else
                Comm.Parameters("@Cd_Pessoa").Value = Convert.DBNull
            End If

            If Not .CdSequencialNota = 0 Then
                Comm.Parameters("@Cd_SequencialNota").Value = .CdSequencialNota
            Else
                Comm.Parameters("@Cd_SequencialNota").Value = Convert.DBNull
            End If

            If Not .CdTransportador = 0 Then
                Comm.Parameters("@Cd_Transportador").Value = .CdTransportador
            Else
                Comm.Parameters("@Cd_Transportador").Value = Convert.DBNull
            End If

            If Not .CdCartaoFidelidade = 0 Then
                Comm.Parameters("@Cd_CartaoFidelidade").Value = .CdCartaoFidelidade
            Else
                Comm.Parameters("@Cd_CartaoFidelidade").Value = Convert.DBNull
            End If

            ' Written with <> instead of Not =, but the result is the same: 0 gives NULL and any
            ' other value is written as is.
            If .CdTipoVenda <> 0 Then
                Comm.Parameters("@Cd_TipoVenda").Value = .CdTipoVenda
            Else
                Comm.Parameters("@Cd_TipoVenda").Value = Convert.DBNull
            End If

            If Not .CdVendedor = 0 Then
                Comm.Parameters("@Cd_Vendedor").Value = .CdVendedor
            Else
                Comm.Parameters("@Cd_Vendedor").Value = Convert.DBNull
            End If

            ' Two values count as "no commitment" here. An empty string (or Nothing, which VB
            ' string comparison treats as "") and the text "0" both give NULL. For example, "0"
            ' gives NULL and "123" is written as "123".
            If .IdEmpenho <> String.Empty AndAlso .IdEmpenho <> "0" Then
                Comm.Parameters("@Id_Empenho").Value = .IdEmpenho
            Else
                Comm.Parameters("@Id_Empenho").Value = Convert.DBNull
            End If

            ' The VB string comparison treats Nothing as equal to String.Empty, so both a missing
            ' and an empty vehicle code become NULL.
            If .CdVeiculo <> String.Empty Then
                Comm.Parameters("@Cd_Veiculo").Value = .CdVeiculo
            Else
                Comm.Parameters("@Cd_Veiculo").Value = Convert.DBNull
            End If

            ' This group of text fields, the NF-e keys, protocols, lot and rejection reason, uses
            ' IsNot Nothing. An empty string reaches the database as "", not NULL.
            If .DsChaveNfe IsNot Nothing Then
                Comm.Parameters("@Ds_ChaveNfe").Value = .DsChaveNfe
            Else
                Comm.Parameters("@Ds_ChaveNfe").Value = Convert.DBNull
            End If

            If .DsChaveNfeOrigem IsNot Nothing Then
                Comm.Parameters("@Ds_ChaveNfeOrigem").Value = .DsChaveNfeOrigem
            Else
                Comm.Parameters("@Ds_ChaveNfeOrigem").Value = Convert.DBNull
            End If

            If .DsImpostoIBPT IsNot Nothing Then
                Comm.Parameters("@Ds_ImpostoIBPT").Value = .DsImpostoIBPT
            Else
                Comm.Parameters("@Ds_ImpostoIBPT").Value = Convert.DBNull
            End If

            If .DsLoteSefaz IsNot Nothing Then
                Comm.Parameters("@Ds_LoteSefaz").Value = .DsLoteSefaz
            Else
                Comm.Parameters("@Ds_LoteSefaz").Value = Convert.DBNull
            End If

            If .DsMotivoRejeicao IsNot Nothing Then
                Comm.Parameters("@Ds_MotivoRejeicao").Value = .DsMotivoRejeicao
            Else
                Comm.Parameters("@Ds_MotivoRejeicao").Value = Convert.DBNull
            End If

            If .DsProtocoloCancelamento IsNot Nothing Then
                Comm.Parameters("@Ds_ProtocoloCancelamento").Value = .DsProtocoloCancelamento
            Else
                Comm.Parameters("@Ds_ProtocoloCancelamento").Value = Convert.DBNull
            End If

            If .DsProtocoloNfe IsNot Nothing Then
                Comm.Parameters("@Ds_ProtocoloNfe").Value = .DsProtocoloNfe
            Else
                Comm.Parameters("@Ds_ProtocoloNfe").Value = Convert.DBNull
            End If

            ' Comparing with Nothing matches the type's default value. An emission date that was
            ' never assigned is stored as NULL, while any other date is written unchanged.
            If Not .dtEmissao = Nothing Then
                Comm.Parameters("@Dt_Emissao").Value = .dtEmissao
            Else
                Comm.Parameters("@Dt_Emissao").Value = Convert.DBNull
            End If

            If Not .DtSaida = Nothing Then
                Comm.Parameters("@Dt_Saida").Value = .DtSaida
            Else
                Comm.Parameters("@Dt_Saida").Value = Convert.DBNull
            End If

            If Not .DtVencimento = Nothing Then
                Comm.Parameters("@Dt_Vencimento").Value = .DtVencimento
            Else
                Comm.Parameters("@Dt_Vencimento").Value = Convert.DBNull
            End If

            ' The Fl_ and Ic_ flags below are passed as they are unless the property holds DBNull.
            ' A False or zero flag is still written as a real value.
            If Not IsDBNull(.FlFatUnicoCupom) Then
                Comm.Parameters("@Fl_FatUnicoCupom").Value = .FlFatUnicoCupom
            Else
                Comm.Parameters("@Fl_FatUnicoCupom").Value = Convert.DBNull
            End If

            If Not IsDBNull(.FlFatVariosCupons) Then
                Comm.Parameters("@Fl_FatVariosCupons").Value = .FlFatVariosCupons
            Else
                Comm.Parameters("@Fl_FatVariosCupons").Value = Convert.DBNull
            End If

            If Not IsDBNull(.FlNfServicosDeCupom) Then
                Comm.Parameters("@Fl_NfServicosDeCupom").Value = .FlNfServicosDeCupom
            Else
                Comm.Parameters("@Fl_NfServicosDeCupom").Value = Convert.DBNull
            End If

            ' The emission hour is kept apart from Dt_Emissao and only Nothing is turned into
            ' NULL, so an empty string is stored as "".
            If .HrEmissao IsNot Nothing Then
                Comm.Parameters("@Hr_Emissao").Value = .HrEmissao
            Else
                Comm.Parameters("@Hr_Emissao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcCancelada) Then
                Comm.Parameters("@Ic_Cancelada").Value = .IcCancelada
            Else
                Comm.Parameters("@Ic_Cancelada").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcConcluido) Then
                Comm.Parameters("@Ic_Concluido").Value = .IcConcluido
            Else
                Comm.Parameters("@Ic_Concluido").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcDestacadoIcmsST) Then
                Comm.Parameters("@Ic_DestacadoIcmsST").Value = .IcDestacadoIcmsST
            Else
                Comm.Parameters("@Ic_DestacadoIcmsST").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                Comm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Comm.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If .NmIdCliente IsNot Nothing Then
                Comm.Parameters("@Nm_IdCliente").Value = .NmIdCliente
            Else
                Comm.Parameters("@Nm_IdCliente").Value = Convert.DBNull
            End If

            If .NmObservacao IsNot Nothing Then
                Comm.Parameters("@Nm_Observacao").Value = .NmObservacao
            Else
                Comm.Parameters("@Nm_Observacao").Value = Convert.DBNull
            End If

            ' The No_ numeric fields in this block use the DBNull test. A zero checksum, final
            ' coupon number, odometer reading or NF-e status is written as 0 instead of NULL.
            If Not IsDBNull(.NoChecksumPAF) Then
                Comm.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF
            Else
                Comm.Parameters("@No_ChecksumPAF").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoCupomFinal) Then
                Comm.Parameters("@No_CupomFinal").Value = .NoCupomFinal
            Else
                Comm.Parameters("@No_CupomFinal").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoKm) Then
                Comm.Parameters("@No_Km").Value = .NoKm
            Else
                Comm.Parameters("@No_Km").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoStatusNFe) Then
                Comm.Parameters("@No_StatusNFe").Value = .NoStatusNFe
            Else
                Comm.Parameters("@No_StatusNFe").Value = Convert.DBNull
            End If

            ' The monetary and tax fields from here to Vl_TotSer all use the DBNull test. A note
            ' with no discount, freight or tax stores 0.00 in those columns, which keeps totals
            ' summable without NULL handling.
            If Not IsDBNull(.TxIss) Then
                Comm.Parameters("@Tx_Iss").Value = .TxIss
            Else
                Comm.Parameters("@Tx_Iss").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlAcrescimo) Then
                Comm.Parameters("@Vl_Acrescimo").Value = .VlAcrescimo
            Else
                Comm.Parameters("@Vl_Acrescimo").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlBasCalIcms) Then
                Comm.Parameters("@Vl_BasCalIcms").Value = .VlBasCalIcms
            Else
                Comm.Parameters("@Vl_BasCalIcms").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlBasCalIcmsST) Then
                Comm.Parameters("@Vl_BasCalIcmsST").Value = .VlBasCalIcmsST
            Else
                Comm.Parameters("@Vl_BasCalIcmsST").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlBasCalIss) Then
                Comm.Parameters("@Vl_BasCalIss").Value = .VlBasCalIss
            Else
                Comm.Parameters("@Vl_BasCalIss").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlBaseCalculoIcmsStAnterior) Then
                Comm.Parameters("@Vl_BaseCalculoIcmsStAnterior").Value = .VlBaseCalculoIcmsStAnterior
            Else
                Comm.Parameters("@Vl_BaseCalculoIcmsStAnterior").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlDesconto) Then
                Comm.Parameters("@Vl_Desconto").Value = .VlDesconto
            Else
                Comm.Parameters("@Vl_Desconto").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlFrete) Then
                Comm.Parameters("@Vl_Frete").Value = .VlFrete
            Else
                Comm.Parameters("@Vl_Frete").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlIcms) Then
                Comm.Parameters("@Vl_Icms").Value = .VlIcms
            Else
                Comm.Parameters("@Vl_Icms").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlIcmsST) Then
                Comm.Parameters("@Vl_IcmsST").Value = .VlIcmsST
            Else
                Comm.Parameters("@Vl_IcmsST").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlIcmsStAnterior) Then
                Comm.Parameters("@Vl_IcmsStAnterior").Value = .VlIcmsStAnterior
            Else
                Comm.Parameters("@Vl_IcmsStAnterior").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlIPI) Then
                Comm.Parameters("@Vl_IPI").Value = .VlIPI
            Else
                Comm.Parameters("@Vl_IPI").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlIsentas) Then
                Comm.Parameters("@Vl_Isentas").Value = .VlIsentas
            Else
                Comm.Parameters("@Vl_Isentas").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlIss) Then
                Comm.Parameters("@Vl_Iss").Value = .VlIss
            Else
                Comm.Parameters("@Vl_Iss").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlIssRetido) Then
                Comm.Parameters("@Vl_IssRetido").Value = .VlIssRetido
            Else
                Comm.Parameters("@Vl_IssRetido").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlOutrasDespesas) Then
                Comm.Parameters("@Vl_OutrasDespesas").Value = .VlOutrasDespesas
            Else
                Comm.Parameters("@Vl_OutrasDespesas").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlSeguro) Then
                Comm.Parameters("@Vl_Seguro").Value = .VlSeguro
            Else
                Comm.Parameters("@Vl_Seguro").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlSubTrib) Then
                Comm.Parameters("@Vl_SubTrib").Value = .VlSubTrib
            Else
                Comm.Parameters("@Vl_SubTrib").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlTotal) Then
                Comm.Parameters("@Vl_Total").Value = .VlTotal
            Else
                Comm.Parameters("@Vl_Total").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlTotalLiquido) Then
                Comm.Parameters("@Vl_TotalLiquido").Value = .VlTotalLiquido
            Else
                Comm.Parameters("@Vl_TotalLiquido").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlTotProd) Then
                Comm.Parameters("@Vl_TotProd").Value = .VlTotProd
            Else
                Comm.Parameters("@Vl_TotProd").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlTotSer) Then
                Comm.Parameters("@Vl_TotSer").Value = .VlTotSer
            Else
                Comm.Parameters("@Vl_TotSer").Value = Convert.DBNull
            End If

            ' The same default-value test as the other dates is used here. An unset transmission
            ' deadline or billing date becomes NULL rather than the type's default.
            If Not .DtLimiteTransmissaoNf = Nothing Then
                Comm.Parameters("@Dt_LimiteTransmissaoNf").Value = .DtLimiteTransmissaoNf
            Else
                Comm.Parameters("@Dt_LimiteTransmissaoNf").Value = Convert.DBNull
            End If

            If Not .DtFaturamento = Nothing Then
                Comm.Parameters("@Dt_Faturamento").Value = .DtFaturamento
            Else
                Comm.Parameters("@Dt_Faturamento").Value = Convert.DBNull
            End If

            ' Nothing and "" both give NULL here, because the comparison uses VB string equality.
            If Not .DsSerieComputador = String.Empty Then
                Comm.Parameters("@Ds_SerieComputador").Value = .DsSerieComputador
            Else
                Comm.Parameters("@Ds_SerieComputador").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoAndamentoVenda) Then
                Comm.Parameters("@No_AndamentoVenda").Value = .NoAndamentoVenda
            Else
                Comm.Parameters("@No_AndamentoVenda").Value = Convert.DBNull
            End If

            ' This condition is the value itself, converted to Boolean. Any value that converts to
            ' False goes in as NULL; for a number that means zero is NULL and any other value is
            ' written.
            If .CdCaixaOrigem Then
                Comm.Parameters("@Cd_CaixaOrigem").Value = .CdCaixaOrigem
            Else
                Comm.Parameters("@Cd_CaixaOrigem").Value = Convert.DBNull
            End If

            ' The delivery, take-away and customer-call fields use the DBNull test, so their zero
            ' or False values are stored as they are.
            If Not IsDBNull(.IcFazerEntrega) Then
                Comm.Parameters("@Ic_FazerEntrega").Value = .IcFazerEntrega
            Else
                Comm.Parameters("@Ic_FazerEntrega").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoAndamentoEntrega) Then
                Comm.Parameters("@No_AndamentoEntrega").Value = .NoAndamentoEntrega
            Else
                Comm.Parameters("@No_AndamentoEntrega").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoSenhaChamadaCliente) Then
                Comm.Parameters("@No_SenhaChamadaCliente").Value = .NoSenhaChamadaCliente
            Else
                Comm.Parameters("@No_SenhaChamadaCliente").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlEntrega) Then
                Comm.Parameters("@Vl_Entrega").Value = .VlEntrega
            Else
                Comm.Parameters("@Vl_Entrega").Value = Convert.DBNull
            End If

            If Not IsDBNull(.TxDesconto) Then
                Comm.Parameters("@Tx_Desconto").Value = .TxDesconto
            Else
                Comm.Parameters("@Tx_Desconto").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcParaViagem) Then
                Comm.Parameters("@Ic_ParaViagem").Value = .IcParaViagem
            Else
                Comm.Parameters("@Ic_ParaViagem").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoTipoPessoa) Then
                Comm.Parameters("@No_TipoPessoa").Value = .NoTipoPessoa
            Else
                Comm.Parameters("@No_TipoPessoa").Value = Convert.DBNull
            End If

            ' Not ... Is Nothing is the same test as IsNot Nothing. An empty XML string is stored
            ' as "" and only Nothing becomes NULL.
            If Not .DsXML Is Nothing Then
                Comm.Parameters("@Ds_XML").Value = .DsXML
            Else
                Comm.Parameters("@Ds_XML").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcFaturado) Then
                Comm.Parameters("@Ic_Faturado").Value = .IcFaturado
            Else
                Comm.Parameters("@Ic_Faturado").Value = Convert.DBNull
            End If

            ' The reference month/year text is tested only for Nothing, so "" is written as an
            ' empty string.
            If .DsMesAnoReferencia IsNot Nothing Then
                Comm.Parameters("@Ds_MesAnoReferencia").Value = .DsMesAnoReferencia
            Else
                Comm.Parameters("@Ds_MesAnoReferencia").Value = Convert.DBNull
            End If

            If Not .DtEfetuadoFaturamento = Nothing Then
                Comm.Parameters("@Dt_EfetuadoFaturamento").Value = .DtEfetuadoFaturamento
            Else
                Comm.Parameters("@Dt_EfetuadoFaturamento").Value = Convert.DBNull
            End If

            ' For a numeric property, Nothing compares as 0. A previous odometer reading of 0 is
            ' therefore stored as NULL, unlike No_Km above, which keeps 0.
            If Not .NoKmAnterior = Nothing Then
                Comm.Parameters("@No_KmAnterior").Value = .NoKmAnterior
            Else
                Comm.Parameters("@No_KmAnterior").Value = Convert.DBNull
            End If

            ' Zero means "not measured" for the average and the distance driven, so a real zero is
            ' stored as NULL too. For example, QtKmRodado = 0 gives NULL and 250 gives 250.
            If Not .QtMediaKmPorLitro = 0 Then
                Comm.Parameters("@Qt_MediaKmPorLitro").Value = .QtMediaKmPorLitro
            Else
                Comm.Parameters("@Qt_MediaKmPorLitro").Value = Convert.DBNull
            End If

            If Not .QtKmRodado = 0 Then
                Comm.Parameters("@Qt_KmRodado").Value = .QtKmRodado
            Else
                Comm.Parameters("@Qt_KmRodado").Value = Convert.DBNull
            End If

            If Not .NoRequisicao = 0 Then
                Comm.Parameters("@No_Requisicao").Value = .NoRequisicao
            Else
                Comm.Parameters("@No_Requisicao").Value = Convert.DBNull
            End If

            ' For strings, = Nothing is true for both Nothing and "". A blank driver name, order
            ' text or computer name is stored as NULL, which differs from the IsNot Nothing fields
            ' above.
            If Not .NmMotorista = Nothing Then
                Comm.Parameters("@Nm_Motorista").Value = .NmMotorista
            Else
                Comm.Parameters("@Nm_Motorista").Value = Convert.DBNull
            End If

            If Not .DsPedido = Nothing Then
                Comm.Parameters("@Ds_Pedido").Value = .DsPedido
            Else
                Comm.Parameters("@Ds_Pedido").Value = Convert.DBNull
            End If

            If Not .NmComputador = Nothing Then
                Comm.Parameters("@Nm_Computador").Value = .NmComputador
            Else
                Comm.Parameters("@Nm_Computador").Value = Convert.DBNull
            End If

            ' The freight mode is tested for DBNull, so a value of 0 is written as 0 and not
            ' treated as absent.
            If Not IsDBNull(.NoModalidadeDoFrete) Then
                Comm.Parameters("@No_ModalidadeDoFrete").Value = .NoModalidadeDoFrete
            Else
                Comm.Parameters("@No_ModalidadeDoFrete").Value = Convert.DBNull
            End If

            ' Like the driver name, a blank volume type (Nothing or "") becomes NULL.
            If Not .DsEspecieDoVolumeTransportado = Nothing Then
                Comm.Parameters("@Ds_EspecieDoVolumeTransportado").Value = .DsEspecieDoVolumeTransportado
            Else
                Comm.Parameters("@Ds_EspecieDoVolumeTransportado").Value = Convert.DBNull
            End If

            ' The volume count and the net and gross weights keep zero as a real value. Only
            ' DBNull in the property gives NULL.
            If Not IsDBNull(.QtVolumeTransportado) Then
                Comm.Parameters("@Qt_VolumeTransportado").Value = .QtVolumeTransportado
            Else
                Comm.Parameters("@Qt_VolumeTransportado").Value = Convert.DBNull
            End If

            If Not IsDBNull(.QtPesoLiquido) Then
                Comm.Parameters("@Qt_PesoLiquido").Value = .QtPesoLiquido
            Else
                Comm.Parameters("@Qt_PesoLiquido").Value = Convert.DBNull
            End If

            If Not IsDBNull(.QtPesoBruto) Then
                Comm.Parameters("@Qt_PesoBruto").Value = .QtPesoBruto
            Else
                Comm.Parameters("@Qt_PesoBruto").Value = Convert.DBNull
            End If

            ' The substitute note key follows the NF-e key rule: only Nothing becomes NULL.
            If .DsChaveDaNotaSubstituta IsNot Nothing Then
                Comm.Parameters("@Ds_ChaveDaNotaSubstituta").Value = .DsChaveDaNotaSubstituta
            Else
                Comm.Parameters("@Ds_ChaveDaNotaSubstituta").Value = Convert.DBNull
            End If

            ' The recipient code is the last parameter filled. Zero means "no recipient" and gives
            ' NULL.
            If .CdDestinatario <> 0 Then
                Comm.Parameters("@Cd_Destinatario").Value = .CdDestinatario
            Else
                Comm.Parameters("@Cd_Destinatario").Value = Convert.DBNull
            End If

        End With

        ' The command runs only after every parameter has been set, and as a non-query its
        ' affected-row count is not used. If it fails, no row is inserted by this call.
        Try
            Comm.ExecuteNonQuery()
        Catch ex As SqlException
            ' SQL Server errors are rethrown as ExecuteSqlException with a message built by
            ' MergeSqlEParametro from the command and the error. The original SqlException is kept
            ' as the inner exception so callers can still inspect its number.
            Throw New ExecuteSqlException(Comm.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            ' Any other failure is passed on as the same exception object without wrapping, so
            ' only SqlException is turned into ExecuteSqlException.
            Throw ex
        End Try

    End Sub
#End Region

End Class
#End If
