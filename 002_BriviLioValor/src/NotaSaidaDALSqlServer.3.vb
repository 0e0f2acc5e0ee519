' Writes one outgoing invoice record back to the database. _alterar gets the update command from
' _consultarComandoAtualizar for the connection held by BDados, fills the named parameters it uses
' from the matching NotaSaidaBO properties, and runs the command once. Each field has its own test
' for when to send null. Codes are tested against zero, dates against DateTime.MinValue, some
' strings against Nothing or an empty string, and the remaining values against DBNull.Value. The
' command must already carry every parameter name used here, and all parameters are set before the
' command runs. SqlException failures leave as ExecuteSqlException; any other failure during
' execution is rethrown.
Option Explicit On
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor
Imports BriviLio.Valor.Comum.Seguranca
Imports System.Runtime.CompilerServices
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Exceptions

Partial Public Class NotaSaidaDALSqlServer
    Implements INotaSaidaDAL

#Region "Métodos Públicos"
    ''' <summary>
    ''' Fills every update parameter from NotaSaidaBO and runs the command once. A field that is
    ''' unset is sent as null, not left out, and NotaSaidaBO itself is not changed.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef NotaSaidaBO As NotaSaidaBO) Implements INotaSaidaDAL._alterar
        ' The command from _consultarComandoAtualizar must already hold a parameter for each name
        ' used below. Setting a name that command lacks fails at the lookup; the parameter is not
        ' added.
        Dim cm As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With cm

            ' Inside this block a leading dot means NotaSaidaBO, not the outer cm, so every
            ' parameter is reached through cm by name.
            With NotaSaidaBO

                ' Numeric codes use 0 to mean "not set", so 0 is written as null and a real code
                ' of 0 can never be stored here. For example, CdPessoaUsuaria = 0 sends NULL and
                ' CdPessoaUsuaria = 12 sends 12.
                If .CdPessoaUsuaria <> 0 Then
                    ' The value goes into Value as it is and is not checked against the
                    ' parameter's database type here, so a value that does not fit the parameter
                    ' only fails when the command runs.
                    cm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    ' Convert.DBNull is DBNull.Value, which the provider sends as SQL NULL.
                    ' Leaving Value as Nothing would mean the parameter has no value at all, which
                    ' is not the same as a null one.
                    cm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If

                If .CdTipoNF <> 0 Then
                    ' A CdTipoNF of 3, for example, is sent as 3. The code is passed through
                    ' unchanged, and this method does not check that it refers to an existing row.
                    cm.Parameters("@Cd_TipoNF").Value = .CdTipoNF
                Else
                    cm.Parameters("@Cd_TipoNF").Value = Convert.DBNull
                End If

                ' The same rule applies here: an invoice number of 0 is stored as null, not as 0.
                If .NoNota <> 0 Then
                    ' The test is for exactly zero, so any other number goes out unchanged. A
                    ' negative value such as -5 is also sent as -5.
                    cm.Parameters("@No_Nota").Value = .NoNota
                Else
                    cm.Parameters("@No_Nota").Value = Convert.DBNull
                End If

                If .CdCaixa <> 0 Then
                    ' CdCaixa and CdCaixaOrigem further down are tested separately. A note with
                    ' CdCaixa = 4 and CdCaixaOrigem = 0 therefore sends 4 and NULL.
                    cm.Parameters("@Cd_Caixa").Value = .CdCaixa
                Else
                    cm.Parameters("@Cd_Caixa").Value = Convert.DBNull
                End If

                ' Only Nothing becomes null here; an empty string is sent as an empty string.
                ' Every other string tested with IsNot Nothing works the same way.
                If .CdCfop IsNot Nothing Then
                    ' No trimming is done, so a CFOP with a trailing space is sent with the space.
                    ' The column receives exactly the text the object holds.
                    cm.Parameters("@Cd_Cfop").Value = .CdCfop
                Else
                    cm.Parameters("@Cd_Cfop").Value = Convert.DBNull
                End If

                If .CdContaAReceber <> 0 Then
                    ' No field here depends on another, so the order of these blocks does not
                    ' change what is sent. Each parameter is set only from its own property.
                    cm.Parameters("@Cd_ContaAReceber").Value = .CdContaAReceber
                Else
                    cm.Parameters("@Cd_ContaAReceber").Value = Convert.DBNull
                End If

                ' IsDBNull is true only for DBNull.Value, so a 0 here is sent as 0, unlike the
                ' codes above. This holds for every IsDBNull test below, so VlDesconto = 0 stores
                ' 0 while CdVendedor = 0 stores null.
                If Not IsDBNull(.CdOperacao) Then
                    ' IsDBNull returns False for Nothing. If this property can hold Nothing, that
                    ' Nothing takes the first branch and is assigned as Value; only DBNull.Value
                    ' takes the Else branch and becomes NULL.
                    cm.Parameters("@Cd_Operacao").Value = .CdOperacao
                Else
                    cm.Parameters("@Cd_Operacao").Value = Convert.DBNull
                End If

                If .CdPessoa <> 0 Then
                    ' CdPessoa and CdDestinatario near the end are separate parameters with
                    ' separate zero tests. Either one can be NULL while the other holds a code.
                    cm.Parameters("@Cd_Pessoa").Value = .CdPessoa
                Else
                    cm.Parameters("@Cd_Pessoa").Value = Convert.DBNull
                End If

                If .CdSequencialNota <> 0 Then
                    cm.Parameters("@Cd_SequencialNota").Value = .CdSequencialNota
                Else
                    cm.Parameters("@Cd_SequencialNota").Value = Convert.DBNull
                End If

                If .CdTransportador <> 0 Then
                    cm.Parameters("@Cd_Transportador").Value = .CdTransportador
                Else
                    cm.Parameters("@Cd_Transportador").Value = Convert.DBNull
                End If

                If .CdCartaoFidelidade <> 0 Then
                    cm.Parameters("@Cd_CartaoFidelidade").Value = .CdCartaoFidelidade
                Else
                    cm.Parameters("@Cd_CartaoFidelidade").Value = Convert.DBNull
                End If

                If .CdTipoVenda <> 0 Then
                    cm.Parameters("@Cd_TipoVenda").Value = .CdTipoVenda
                Else
                    cm.Parameters("@Cd_TipoVenda").Value = Convert.DBNull
                End If

                If .CdVendedor <> 0 Then
                    cm.Parameters("@Cd_Vendedor").Value = .CdVendedor
                Else
                    cm.Parameters("@Cd_Vendedor").Value = Convert.DBNull
                End If

                ' VB string comparison treats Nothing as equal to "", so Nothing, "" and "0" all
                ' become null. Any other text, such as "00" or " 0", is sent as given.
                If .IdEmpenho <> String.Empty AndAlso .IdEmpenho <> "0" Then
                    cm.Parameters("@Id_Empenho").Value = .IdEmpenho
                Else
                    cm.Parameters("@Id_Empenho").Value = Convert.DBNull
                End If

                ' Testing against String.Empty sends both Nothing and "" as null, unlike the IsNot
                ' Nothing tests, which keep "".
                If .CdVeiculo <> String.Empty Then
                    ' A string of spaces such as "  " is not equal to String.Empty, so it is sent
                    ' as spaces rather than as NULL.
                    cm.Parameters("@Cd_Veiculo").Value = .CdVeiculo
                Else
                    cm.Parameters("@Cd_Veiculo").Value = Convert.DBNull
                End If

                If .DsChaveNfe IsNot Nothing Then
                    ' DsChaveNfe, DsChaveNfeOrigem and the Ds text fields that follow send an
                    ' empty string as "". Clearing one of them to "" stores an empty value; only
                    ' Nothing in the property stores NULL.
                    cm.Parameters("@Ds_ChaveNfe").Value = .DsChaveNfe
                Else
                    cm.Parameters("@Ds_ChaveNfe").Value = Convert.DBNull
                End If

                If .DsChaveNfeOrigem IsNot Nothing Then
                    cm.Parameters("@Ds_ChaveNfeOrigem").Value = .DsChaveNfeOrigem
                Else
                    cm.Parameters("@Ds_ChaveNfeOrigem").Value = Convert.DBNull
                End If

                If .DsImpostoIBPT IsNot Nothing Then
                    cm.Parameters("@Ds_ImpostoIBPT").Value = .DsImpostoIBPT
                Else
                    cm.Parameters("@Ds_ImpostoIBPT").Value = Convert.DBNull
                End If

                If .DsLoteSefaz IsNot Nothing Then
                    cm.Parameters("@Ds_LoteSefaz").Value = .DsLoteSefaz
                Else
                    cm.Parameters("@Ds_LoteSefaz").Value = Convert.DBNull
                End If

                If .DsMotivoRejeicao IsNot Nothing Then
                    ' When DsMotivoRejeicao is Nothing, the parameter carries NULL instead of
                    ' being left out, so an update with no reason in the object does not keep a
                    ' reason sent earlier.
                    cm.Parameters("@Ds_MotivoRejeicao").Value = .DsMotivoRejeicao
                Else
                    cm.Parameters("@Ds_MotivoRejeicao").Value = Convert.DBNull
                End If

                If .DsProtocoloCancelamento IsNot Nothing Then
                    cm.Parameters("@Ds_ProtocoloCancelamento").Value = .DsProtocoloCancelamento
                Else
                    cm.Parameters("@Ds_ProtocoloCancelamento").Value = Convert.DBNull
                End If

                If .DsProtocoloNfe IsNot Nothing Then
                    cm.Parameters("@Ds_ProtocoloNfe").Value = .DsProtocoloNfe
                Else
                    cm.Parameters("@Ds_ProtocoloNfe").Value = Convert.DBNull
                End If

                ' An unset DateTime holds DateTime.MinValue, so that value means "no date" and is
                ' written as null. Every other date, time part included, is sent as it is.
                If .dtEmissao <> DateTime.MinValue Then
                    ' dtEmissao and HrEmissao further down are separate parameters with different
                    ' tests. dtEmissao = MinValue with HrEmissao set sends NULL for the date and
                    ' the HrEmissao value as given.
                    cm.Parameters("@Dt_Emissao").Value = .dtEmissao
                Else
                    cm.Parameters("@Dt_Emissao").Value = Convert.DBNull
                End If

                If .DtSaida <> DateTime.MinValue Then
                    ' DtSaida is not compared with dtEmissao or with any other date. An exit date
                    ' earlier than the issue date is sent without complaint.
                    cm.Parameters("@Dt_Saida").Value = .DtSaida
                Else
                    cm.Parameters("@Dt_Saida").Value = Convert.DBNull
                End If

                If .DtVencimento <> DateTime.MinValue Then
                    ' Only the exact default value counts as unset. MinValue plus one tick is not
                    ' equal to MinValue, so it is sent as a real date.
                    cm.Parameters("@Dt_Vencimento").Value = .DtVencimento
                Else
                    cm.Parameters("@Dt_Vencimento").Value = Convert.DBNull
                End If

                ' A flag that holds False is not DBNull, so it is sent as False; only DBNull.Value
                ' becomes null.
                If Not IsDBNull(.FlFatUnicoCupom) Then
                    ' FlFatUnicoCupom and FlFatVariosCupons are written independently. Both can be
                    ' sent as True in one update, because nothing here keeps them exclusive.
                    cm.Parameters("@Fl_FatUnicoCupom").Value = .FlFatUnicoCupom
                Else
                    cm.Parameters("@Fl_FatUnicoCupom").Value = Convert.DBNull
                End If

                If Not IsDBNull(.FlFatVariosCupons) Then
                    cm.Parameters("@Fl_FatVariosCupons").Value = .FlFatVariosCupons
                Else
                    cm.Parameters("@Fl_FatVariosCupons").Value = Convert.DBNull
                End If

                If Not IsDBNull(.FlNfServicosDeCupom) Then
                    cm.Parameters("@Fl_NfServicosDeCupom").Value = .FlNfServicosDeCupom
                Else
                    cm.Parameters("@Fl_NfServicosDeCupom").Value = Convert.DBNull
                End If

                If .HrEmissao IsNot Nothing Then
                    cm.Parameters("@Hr_Emissao").Value = .HrEmissao
                Else
                    cm.Parameters("@Hr_Emissao").Value = Convert.DBNull
                End If

                If Not IsDBNull(.IcCancelada) Then
                    ' Every field is written from the object in the same call, so changing only
                    ' IcCancelada still rewrites all the other parameters. The object must hold
                    ' the note's full current state, not just the changed flag.
                    cm.Parameters("@Ic_Cancelada").Value = .IcCancelada
                Else
                    cm.Parameters("@Ic_Cancelada").Value = Convert.DBNull
                End If

                If Not IsDBNull(.IcConcluido) Then
                    cm.Parameters("@Ic_Concluido").Value = .IcConcluido
                Else
                    cm.Parameters("@Ic_Concluido").Value = Convert.DBNull
                End If

                If Not IsDBNull(.IcDestacadoIcmsST) Then
                    cm.Parameters("@Ic_DestacadoIcmsST").Value = .IcDestacadoIcmsST
                Else
                    cm.Parameters("@Ic_DestacadoIcmsST").Value = Convert.DBNull
                End If

                If Not IsDBNull(.IcSincronizado) Then
                    ' IcSincronizado is written from the object like any other field. This update
                    ' does not set or reset it on its own.
                    cm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    cm.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If

                If .NmIdCliente IsNot Nothing Then
                    cm.Parameters("@Nm_IdCliente").Value = .NmIdCliente
                Else
                    cm.Parameters("@Nm_IdCliente").Value = Convert.DBNull
                End If

                If .NmObservacao IsNot Nothing Then
                    ' The observation text is sent as one value with no length check here. Any
                    ' length limit comes only from the parameter or column definition when the
                    ' command runs.
                    cm.Parameters("@Nm_Observacao").Value = .NmObservacao
                Else
                    cm.Parameters("@Nm_Observacao").Value = Convert.DBNull
                End If

                If Not IsDBNull(.NoChecksumPAF) Then
                    ' The checksum is passed through as held. Nothing here recomputes it from the
                    ' other fields written in this call.
                    cm.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF
                Else
                    cm.Parameters("@No_ChecksumPAF").Value = Convert.DBNull
                End If

                If Not IsDBNull(.NoCupomFinal) Then
                    cm.Parameters("@No_CupomFinal").Value = .NoCupomFinal
                Else
                    cm.Parameters("@No_CupomFinal").Value = Convert.DBNull
                End If

                If Not IsDBNull(.NoKm) Then
                    cm.Parameters("@No_Km").Value = .NoKm
                Else
                    cm.Parameters("@No_Km").Value = Convert.DBNull
                End If

                If Not IsDBNull(.NoStatusNFe) Then
                    cm.Parameters("@No_StatusNFe").Value = .NoStatusNFe
                Else
                    cm.Parameters("@No_StatusNFe").Value = Convert.DBNull
                End If

                If Not IsDBNull(.TxIss) Then
                    ' A rate is written as its value and is not scaled. A TxIss of 5 is sent as 5,
                    ' and 0.05 is sent as 0.05.
                    cm.Parameters("@Tx_Iss").Value = .TxIss
                Else
                    cm.Parameters("@Tx_Iss").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlAcrescimo) Then
                    ' Monetary values pass through with no rounding in this method. Any rounding
                    ' depends on the parameter and column definitions.
                    cm.Parameters("@Vl_Acrescimo").Value = .VlAcrescimo
                Else
                    cm.Parameters("@Vl_Acrescimo").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlBasCalIcms) Then
                    cm.Parameters("@Vl_BasCalIcms").Value = .VlBasCalIcms
                Else
                    cm.Parameters("@Vl_BasCalIcms").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlBasCalIcmsST) Then
                    cm.Parameters("@Vl_BasCalIcmsST").Value = .VlBasCalIcmsST
                Else
                    cm.Parameters("@Vl_BasCalIcmsST").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlBasCalIss) Then
                    cm.Parameters("@Vl_BasCalIss").Value = .VlBasCalIss
                Else
                    cm.Parameters("@Vl_BasCalIss").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlBaseCalculoIcmsStAnterior) Then
                    cm.Parameters("@Vl_BaseCalculoIcmsStAnterior").Value = .VlBaseCalculoIcmsStAnterior
                Else
                    cm.Parameters("@Vl_BaseCalculoIcmsStAnterior").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlDesconto) Then
                    cm.Parameters("@Vl_Desconto").Value = .VlDesconto
                Else
                    cm.Parameters("@Vl_Desconto").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlFrete) Then
                    cm.Parameters("@Vl_Frete").Value = .VlFrete
                Else
                    cm.Parameters("@Vl_Frete").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlIcms) Then
                    cm.Parameters("@Vl_Icms").Value = .VlIcms
                Else
                    cm.Parameters("@Vl_Icms").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlIcmsST) Then
                    cm.Parameters("@Vl_IcmsST").Value = .VlIcmsST
                Else
                    cm.Parameters("@Vl_IcmsST").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlIcmsStAnterior) Then
                    cm.Parameters("@Vl_IcmsStAnterior").Value = .VlIcmsStAnterior
                Else
                    cm.Parameters("@Vl_IcmsStAnterior").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlIPI) Then
                    cm.Parameters("@Vl_IPI").Value = .VlIPI
                Else
                    cm.Parameters("@Vl_IPI").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlIsentas) Then
                    cm.Parameters("@Vl_Isentas").Value = .VlIsentas
                Else
                    cm.Parameters("@Vl_Isentas").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlIss) Then
                    cm.Parameters("@Vl_Iss").Value = .VlIss
                Else
                    cm.Parameters("@Vl_Iss").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlIssRetido) Then
                    cm.Parameters("@Vl_IssRetido").Value = .VlIssRetido
                Else
                    cm.Parameters("@Vl_IssRetido").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlOutrasDespesas) Then
                    cm.Parameters("@Vl_OutrasDespesas").Value = .VlOutrasDespesas
                Else
                    cm.Parameters("@Vl_OutrasDespesas").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlSeguro) Then
                    cm.Parameters("@Vl_Seguro").Value = .VlSeguro
                Else
                    cm.Parameters("@Vl_Seguro").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlSubTrib) Then
                    cm.Parameters("@Vl_SubTrib").Value = .VlSubTrib
                Else
                    cm.Parameters("@Vl_SubTrib").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlTotal) Then
                    ' VlTotal, VlTotalLiquido, VlTotProd and VlTotSer are each sent as held. No
                    ' total is recomputed from its parts here, so the values must already agree
                    ' when the object reaches this method.
                    cm.Parameters("@Vl_Total").Value = .VlTotal
                Else
                    cm.Parameters("@Vl_Total").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlTotalLiquido) Then
                    cm.Parameters("@Vl_TotalLiquido").Value = .VlTotalLiquido
                Else
                    cm.Parameters("@Vl_TotalLiquido").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlTotProd) Then
                    cm.Parameters("@Vl_TotProd").Value = .VlTotProd
                Else
                    cm.Parameters("@Vl_TotProd").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlTotSer) Then
                    cm.Parameters("@Vl_TotSer").Value = .VlTotSer
                Else
                    cm.Parameters("@Vl_TotSer").Value = Convert.DBNull
                End If

                ' Same date rule: DateTime.MinValue becomes null, and any other value is sent.
                If .DtLimiteTransmissaoNf <> DateTime.MinValue Then
                    cm.Parameters("@Dt_LimiteTransmissaoNf").Value = .DtLimiteTransmissaoNf
                Else
                    cm.Parameters("@Dt_LimiteTransmissaoNf").Value = Convert.DBNull
                End If

                If .DtFaturamento <> DateTime.MinValue Then
                    ' DtFaturamento and DtEfetuadoFaturamento below are nulled only by their own
                    ' MinValue tests. One date can be stored while the other is NULL.
                    cm.Parameters("@Dt_Faturamento").Value = .DtFaturamento
                Else
                    cm.Parameters("@Dt_Faturamento").Value = Convert.DBNull
                End If

                ' Like CdVeiculo, both Nothing and "" become null here.
                If .DsSerieComputador <> String.Empty Then
                    cm.Parameters("@Ds_SerieComputador").Value = .DsSerieComputador
                Else
                    cm.Parameters("@Ds_SerieComputador").Value = Convert.DBNull
                End If

                If Not IsDBNull(.NoAndamentoVenda) Then
                    cm.Parameters("@No_AndamentoVenda").Value = .NoAndamentoVenda
                Else
                    cm.Parameters("@No_AndamentoVenda").Value = Convert.DBNull
                End If

                ' Same as the other codes: 0 becomes null.
                If .CdCaixaOrigem <> 0 Then
                    cm.Parameters("@Cd_CaixaOrigem").Value = .CdCaixaOrigem
                Else
                    cm.Parameters("@Cd_CaixaOrigem").Value = Convert.DBNull
                End If

                If Not IsDBNull(.IcFazerEntrega) Then
                    ' IcFazerEntrega is not checked against VlEntrega. IcFazerEntrega = False with
                    ' VlEntrega = 10 stores both values as given.
                    cm.Parameters("@Ic_FazerEntrega").Value = .IcFazerEntrega
                Else
                    cm.Parameters("@Ic_FazerEntrega").Value = Convert.DBNull
                End If

                If Not IsDBNull(.NoAndamentoEntrega) Then
                    cm.Parameters("@No_AndamentoEntrega").Value = .NoAndamentoEntrega
                Else
                    cm.Parameters("@No_AndamentoEntrega").Value = Convert.DBNull
                End If

                If Not IsDBNull(.NoSenhaChamadaCliente) Then
                    cm.Parameters("@No_SenhaChamadaCliente").Value = .NoSenhaChamadaCliente
                Else
                    cm.Parameters("@No_SenhaChamadaCliente").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlEntrega) Then
                    cm.Parameters("@Vl_Entrega").Value = .VlEntrega
                Else
                    cm.Parameters("@Vl_Entrega").Value = Convert.DBNull
                End If

                If Not IsDBNull(.TxDesconto) Then
                    ' TxDesconto and VlDesconto are both written as held, and neither is derived
                    ' from the other here. A rate of 10 with a value of 0 is stored exactly that
                    ' way.
                    cm.Parameters("@Tx_Desconto").Value = .TxDesconto
                Else
                    cm.Parameters("@Tx_Desconto").Value = Convert.DBNull
                End If

                If Not IsDBNull(.IcParaViagem) Then
                    cm.Parameters("@Ic_ParaViagem").Value = .IcParaViagem
                Else
                    cm.Parameters("@Ic_ParaViagem").Value = Convert.DBNull
                End If

                If Not IsDBNull(.NoTipoPessoa) Then
                    cm.Parameters("@No_TipoPessoa").Value = .NoTipoPessoa
                Else
                    cm.Parameters("@No_TipoPessoa").Value = Convert.DBNull
                End If

                ' Not ... Is Nothing is the same test as IsNot Nothing, so an empty XML string is
                ' sent as "", not null.
                If Not .DsXML Is Nothing Then
                    ' The whole XML text goes into one parameter value. It is not parsed or
                    ' validated here, so text that is not well formed reaches the database
                    ' unchanged.
                    cm.Parameters("@Ds_XML").Value = .DsXML
                Else
                    cm.Parameters("@Ds_XML").Value = Convert.DBNull
                End If

                If Not IsDBNull(.IcFaturado) Then
                    ' IcFaturado is not tied to DtEfetuadoFaturamento below. True with a MinValue
                    ' date sends True and NULL.
                    cm.Parameters("@Ic_Faturado").Value = .IcFaturado
                Else
                    cm.Parameters("@Ic_Faturado").Value = Convert.DBNull
                End If

                If .DsMesAnoReferencia IsNot Nothing Then
                    ' The reference month is sent as text in whatever format the object holds,
                    ' with no date parsing here.
                    cm.Parameters("@Ds_MesAnoReferencia").Value = .DsMesAnoReferencia
                Else
                    cm.Parameters("@Ds_MesAnoReferencia").Value = Convert.DBNull
                End If

                If .DtEfetuadoFaturamento <> DateTime.MinValue Then
                    cm.Parameters("@Dt_EfetuadoFaturamento").Value = .DtEfetuadoFaturamento
                Else
                    cm.Parameters("@Dt_EfetuadoFaturamento").Value = Convert.DBNull
                End If

                ' These km and quantity fields follow the code rule, so a reading of exactly 0 is
                ' stored as null. NoKm above uses the IsDBNull test and keeps its 0, so the two km
                ' fields treat zero differently.
                If .NoKmAnterior <> 0 Then
                    cm.Parameters("@No_KmAnterior").Value = .NoKmAnterior
                Else
                    cm.Parameters("@No_KmAnterior").Value = Convert.DBNull
                End If

                If .QtMediaKmPorLitro <> 0 Then
                    ' If the property holds a fraction such as 0.5, that is not equal to 0 and is
                    ' sent. Only an exact 0 becomes NULL.
                    cm.Parameters("@Qt_MediaKmPorLitro").Value = .QtMediaKmPorLitro
                Else
                    cm.Parameters("@Qt_MediaKmPorLitro").Value = Convert.DBNull
                End If

                If .QtKmRodado <> 0 Then
                    ' QtKmRodado is not computed from NoKm and NoKmAnterior here. All three are
                    ' sent as held, so keeping them consistent is up to the caller.
                    cm.Parameters("@Qt_KmRodado").Value = .QtKmRodado
                Else
                    cm.Parameters("@Qt_KmRodado").Value = Convert.DBNull
                End If

                If .NoRequisicao <> 0 Then
                    cm.Parameters("@No_Requisicao").Value = .NoRequisicao
                Else
                    cm.Parameters("@No_Requisicao").Value = Convert.DBNull
                End If

                ' If NmMotorista is a String, comparing it with Nothing works like comparing with
                ' "", so both Nothing and "" become null. DsPedido, NmComputador and
                ' DsEspecieDoVolumeTransportado below use the same test.
                If .NmMotorista <> Nothing Then
                    cm.Parameters("@Nm_Motorista").Value = .NmMotorista
                Else
                    cm.Parameters("@Nm_Motorista").Value = Convert.DBNull
                End If

                If .DsPedido <> Nothing Then
                    cm.Parameters("@Ds_Pedido").Value = .DsPedido
                Else
                    cm.Parameters("@Ds_Pedido").Value = Convert.DBNull
                End If

                If .NmComputador <> Nothing Then
                    cm.Parameters("@Nm_Computador").Value = .NmComputador
                Else
                    cm.Parameters("@Nm_Computador").Value = Convert.DBNull
                End If

                If Not IsDBNull(.NoModalidadeDoFrete) Then
                    cm.Parameters("@No_ModalidadeDoFrete").Value = .NoModalidadeDoFrete
                Else
                    cm.Parameters("@No_ModalidadeDoFrete").Value = Convert.DBNull
                End If

                If .DsEspecieDoVolumeTransportado <> Nothing Then
                    cm.Parameters("@Ds_EspecieDoVolumeTransportado").Value = .DsEspecieDoVolumeTransportado
                Else
                    cm.Parameters("@Ds_EspecieDoVolumeTransportado").Value = Convert.DBNull
                End If

                If Not IsDBNull(.QtVolumeTransportado) Then
                    cm.Parameters("@Qt_VolumeTransportado").Value = .QtVolumeTransportado
                Else
                    cm.Parameters("@Qt_VolumeTransportado").Value = Convert.DBNull
                End If

                If Not IsDBNull(.QtPesoLiquido) Then
                    ' QtPesoLiquido and QtPesoBruto are sent independently. A net weight above the
                    ' gross weight is not rejected here.
                    cm.Parameters("@Qt_PesoLiquido").Value = .QtPesoLiquido
                Else
                    cm.Parameters("@Qt_PesoLiquido").Value = Convert.DBNull
                End If

                If Not IsDBNull(.QtPesoBruto) Then
                    cm.Parameters("@Qt_PesoBruto").Value = .QtPesoBruto
                Else
                    cm.Parameters("@Qt_PesoBruto").Value = Convert.DBNull
                End If

                ' Only Nothing becomes null; an empty key is sent as "".
                If Not .DsChaveDaNotaSubstituta Is Nothing Then
                    cm.Parameters("@Ds_ChaveDaNotaSubstituta").Value = .DsChaveDaNotaSubstituta
                Else
                    cm.Parameters("@Ds_ChaveDaNotaSubstituta").Value = Convert.DBNull
                End If

                ' Same as the other codes: a CdDestinatario of 0 is stored as null.
                If .CdDestinatario <> 0 Then
                    cm.Parameters("@Cd_Destinatario").Value = .CdDestinatario
                Else
                    cm.Parameters("@Cd_Destinatario").Value = Convert.DBNull
                End If

            End With

            ' Every parameter is set before this point, so the error path below reports the full
            ' set that was sent.
            Try
                ' The affected-row count is not checked, so an update that matches no row returns
                ' without error.
                cm.ExecuteNonQuery()
            Catch erro As SqlException
                ' The SqlException becomes the inner exception, which keeps the server's error
                ' number and message. MergeSqlEParametro combines that error with the parameter
                ' values for the outer message.
                Throw New ExecuteSqlException(cm.MergeSqlEParametro(erro), erro)
            Catch erro As Exception
                ' The parameter lookups above run before the Try, so their exceptions never reach
                ' this handler. Here only failures from ExecuteNonQuery that are not SqlException
                ' arrive, and they leave the method as the same exception object, not wrapped.
                Throw erro
            End Try

        End With

    End Sub

#End Region

End Class
